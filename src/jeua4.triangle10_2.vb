' Handles the release of the triangle10_2 piece on the jeua4 form. It tries to snap the piece next
' to a piece that is already placed, checks that the colour code of each touching edge is
' compatible, and opens a calculseul window holding one arithmetic exercise per matched edge.
' Three placements are tried in order: to the right of a placed piece, to its left, then under it.
' Each later placement runs only when the earlier ones snapped nothing. Each placement snaps the
' piece, looks for further neighbours at exact offsets of 30 pixels sideways or 53 pixels upward,
' and then rejects an overlap with an even-suffixed placed piece. Results travel through form
' fields such as the tr flags, the chiffre values, couleur, operation and compteurtriangle, and a
' refused drop sends the piece back to triangle10_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle10_2. Placed pieces are recognised by
    ''' Enabled = False, and a successful snap disables triangle10_2 in the same way, which is why
    ''' the overlap scans below exclude its own name.
    ''' </summary>
    Private Sub triangle10_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_2.MouseUpEvent

        ' There is one window variable per placement kind, but at most one window opens per
        ' release, because each later placement runs only when the earlier ones did not snap.
        Dim calculavec As calculseul
        Dim calculseula As calculseul
        Dim calculseulb As calculseul

        ' A right click brings triangle10_3 in front in place of this piece. The placement logic
        ' below does not run for triangle10_2 afterwards.
        If e.button = 2 Then

            ' The swap happens before _mouseDown is cleared and before any flag is reset, so none
            ' of the state below is touched by a right click.
            triangle10_2.Visible = False
            triangle10_3.Visible = True
            triangle10_3.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown; any other button value that is not the right
        ' button still runs the placement logic below without clearing it.
        If e.button = 1 Then


            _mouseDown = False

        End If

        ' The nine tr flags record, for placement 1 (right of a piece), 2 (left of a piece) and 3
        ' (under a piece), whether the snap itself (trg), the second neighbour (trd) and the third
        ' neighbour (trh) were found. They restart at 0 on every release so results from an
        ' earlier drop cannot leak into this one.
        trg1 = 0

        trd1 = 0

        trh1 = 0
        trg2 = 0

        trd2 = 0

        trh2 = 0
        trg3 = 0

        trd3 = 0

        trh3 = 0


        ' These are fixed values for this piece's three edges. Each exercise row pairs one of them
        ' with the value read from a neighbour's touching edge: chiffre1g with a piece on the
        ' left, chiffre1d with a piece on the right and chiffre1h with a piece above, in all three
        ' placements.
        chiffre1g = 2

        chiffre1d = 7

        chiffre1h = 3

        ' First placement: scans every name triangleN_M with N from 1 to 61 and odd M (1, 3, 5),
        ' which is 183 names. For each name it walks all of Panel1's controls to find a match, and
        ' a name with no matching control is simply skipped.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                triangle = "triangle" & CStr(a) & "_" & CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A candidate must already be placed (disabled). The drop must also be
                        ' higher than socle1's top by more than one piece height, measured with
                        ' triangle1_1's height; a drop any lower never snaps in this scan.
                        If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' "triangle5_3" gives the key "coul5_3d". The trailing letter chooses
                            ' which edge of the candidate is asked about, here the one touching a
                            ' piece dropped on its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle receives its key through the shared couleur1 field
                            ' and is called for every placed candidate, whether near or not. Only
                            ' the couleur value read right after it, inside the distance test,
                            ' affects the result.
                            Call couleur_triangle()

                            ' The snap window is ±10 pixels around the slot 30 pixels right of the
                            ' candidate, at the same Top. For example, a candidate at Top 100,
                            ' Left 200 and a drop at Top 106, Left 223 give differences of 6 and
                            ' -7, so the piece snaps to Top 100, Left 230.
                            If triangle10_2.Top - ctrl.Top <= 10 And triangle10_2.Top - ctrl.Top >= -10 And triangle10_2.Left - (ctrl.Left + 30) <= 10 And triangle10_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' A left-hand neighbour's d edge accepts only couleur 1 or 4.
                                ' Across the method, 1 goes with d edges, 3 with g edges and 2
                                ' with b edges, while 4 is accepted on every edge.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage is driven the same way, through the shared chiffre
                                    ' field, and its d result is copied into chiffre2d before any
                                    ' other chiffrage call is made.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    Call chiffrage()

                                    chiffre2d = chiffred

                                    triangle10_2.Top = ctrl.Top

                                    triangle10_2.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, which is the same mark
                                    ' the scans use to find neighbours. The scan is not left after
                                    ' a snap, so later names are still tested against the new
                                    ' position.
                                    triangle10_2.Enabled = False

                                    trg1 = 1


                                Else

                                    ' A colour mismatch inside the snap window sends the piece
                                    ' back to triangle10_1's position and ends the handler, so no
                                    ' window opens and the counter is not incremented; Enabled is
                                    ' left unchanged here.
                                    triangle10_2.Top = triangle10_1.Top

                                    triangle10_2.Left = triangle10_1.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next


            Next

        Next

        ' Looks for a right-hand neighbour of the snapped piece. Unlike the snap, this needs an
        ' exact position, Left + 30 at the same Top, and has no socle1 condition; exact equality
        ' works because the snap set Top and Left from an existing piece's coordinates.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The g key asks about the candidate's edge that faces a piece on
                                ' its left, which here is triangle10_2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                If triangle10_2.Left + 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then

                                    ' A mismatch here undoes the snap. The piece returns to
                                    ' triangle10_1's position and is re-enabled so it no longer
                                    ' counts as placed, and the handler ends before any window is
                                    ' shown.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Looks for a piece exactly 53 pixels above at the same Left. Its b edge is tested,
        ' accepting couleur 2 or 4, and its value is later paired with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()

                                If triangle10_2.Top - 53 = ctrl3.Top And triangle10_2.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1


                                    Else

                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap check over even-suffixed names (2, 4, 6): a placed piece sitting exactly at
        ' triangle10_2's Top and Left means the slot is taken. It runs even when nothing snapped,
        ' and triangle10_2 is excluded by name because a successful snap above has disabled it and
        ' it carries an even suffix itself.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then


                                ' Re-enabling clears the placed mark that a snap set. The tr flags
                                ' stay set, but the early exit means no window opens and the
                                ' counter is not touched.
                                triangle10_2.Enabled = True

                                triangle10_2.Top = triangle10_1.Top

                                triangle10_2.Left = triangle10_1.Left

                                triangle10_2.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Builds the exercise window for the first placement. Show is modeless, so the fields
        ' below are filled after the window is already on screen, and the handler returns without
        ' waiting for it.
        If trg1 = 1 Then

            calculavec = New calculseul

            calculavec.Show()

            ' Row 1 pairs the left neighbour's d value with chiffre1g. operation selects the sign:
            ' 1 is addition in the given order, 2 is subtraction and 4 is division with the larger
            ' value first, and 3 is multiplication in random order. Any other value leaves row 1
            ' as the window created it.
            If operation = 1 Then


                calculavec.chiffre1.Text = chiffre2d

                calculavec.chiffre2.Text = chiffre1g

                calculavec.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' Puts the larger value first. For example, chiffre2d 5 and chiffre1g 2 show 5 -
                ' 2, while chiffre2d 1 shows 2 - 1. Equal values take the Else branch, which
                ' produces the same text either way.
                If chiffre2d > chiffre1g Then

                    calculavec.chiffre1.Text = chiffre2d

                    calculavec.chiffre2.Text = chiffre1g

                Else

                    calculavec.chiffre1.Text = chiffre1g

                    calculavec.chiffre2.Text = chiffre2d

                End If


                calculavec.signe1.Text = "-"


            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is always 1 or 2. For
                ' example, Rnd 0.73 gives Int(2.46) = 2, which puts chiffre1g first. Randomize
                ' reseeds from the system timer on each call.
                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calculavec.chiffre1.Text = chiffre2d

                    calculavec.chiffre2.Text = chiffre1g

                Else

                    calculavec.chiffre1.Text = chiffre1g

                    calculavec.chiffre2.Text = chiffre2d


                End If

                calculavec.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its operands exactly as subtraction does.
                If chiffre2d > chiffre1g Then

                    calculavec.chiffre1.Text = chiffre2d

                    calculavec.chiffre2.Text = chiffre1g

                Else

                    calculavec.chiffre1.Text = chiffre1g

                    calculavec.chiffre2.Text = chiffre2d

                End If

                calculavec.signe1.Text = ":"

            End If

            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's g value, chiffre3g, with chiffre1d under the same operation rules as row
            ' 1.
            If trd1 = 1 Then

                If operation = 1 Then


                    calculavec.chiffre3.Text = chiffre3g

                    calculavec.chiffre4.Text = chiffre1d

                    calculavec.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calculavec.chiffre3.Text = chiffre3g

                        calculavec.chiffre4.Text = chiffre1d

                    Else

                        calculavec.chiffre3.Text = chiffre1d

                        calculavec.chiffre4.Text = chiffre3g

                    End If


                    calculavec.signe2.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculavec.chiffre3.Text = chiffre3g

                        calculavec.chiffre4.Text = chiffre1d

                    Else

                        calculavec.chiffre3.Text = chiffre1d

                        calculavec.chiffre4.Text = chiffre3g

                    End If

                    calculavec.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculavec.chiffre3.Text = chiffre3g

                        calculavec.chiffre4.Text = chiffre1d

                    Else

                        calculavec.chiffre3.Text = chiffre1d

                        calculavec.chiffre4.Text = chiffre3g

                    End If

                    calculavec.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the upper neighbour's b value, chiffre4b, with chiffre1h, again under
            ' the same rules.
            If trh1 = 1 Then

                If operation = 1 Then


                    calculavec.chiffre5.Text = chiffre4b

                    calculavec.chiffre6.Text = chiffre1h

                    calculavec.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        calculavec.chiffre5.Text = chiffre4b

                        calculavec.chiffre6.Text = chiffre1h

                    Else

                        calculavec.chiffre5.Text = chiffre1h

                        calculavec.chiffre6.Text = chiffre4b

                    End If

                    calculavec.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculavec.chiffre5.Text = chiffre4b

                        calculavec.chiffre6.Text = chiffre1h

                    Else

                        calculavec.chiffre5.Text = chiffre1h

                        calculavec.chiffre6.Text = chiffre4b

                    End If
                    calculavec.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        calculavec.chiffre5.Text = chiffre4b

                        calculavec.chiffre6.Text = chiffre1h

                    Else

                        calculavec.chiffre5.Text = chiffre1h

                        calculavec.chiffre6.Text = chiffre4b

                    End If

                    calculavec.signe3.Text = ":"

                End If

            End If

            ' A missing neighbour shows "/" in its row's two numbers and result, and the result
            ' control is disabled.
            If trd1 = 0 Then

                calculavec.chiffre3.Text = "/"

                calculavec.chiffre4.Text = "/"

                calculavec.resultat2.Text = "/"

                calculavec.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calculavec.chiffre5.Text = "/"

                calculavec.chiffre6.Text = "/"

                calculavec.resultat3.Text = "/"

                calculavec.resultat3.Enabled = False

            End If

            ' The total is blanked only when both extra rows are missing. A lone exercise
            ' therefore shows no total, while one or two extra rows keep it enabled.
            If trd1 = 0 And trh1 = 0 Then

                calculavec.total.Text = "/"

                calculavec.total.Enabled = False


            End If

            ' When chiffremultiple is 1, the two numbers of every used row get labels showing
            ' nombrechiffre followed by " x". Labels of unused rows are left as the window created
            ' them.
            If chiffremultiple = 1 Then

                calculavec.m1.Text = nombrechiffre & " x"

                calculavec.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calculavec.m3.Text = nombrechiffre & " x"

                    calculavec.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calculavec.m5.Text = nombrechiffre & " x"

                    calculavec.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' Second placement, tried only when the first did not snap. The piece goes 30 pixels left
        ' of a placed candidate, so the candidate's g edge is the one that touches it.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Uses the same ±10 window, centred 30 pixels left of the
                                ' candidate. For example, a candidate at Left 200 and a drop at
                                ' Left 175 give 175 - 170 = 5, so the piece snaps to Left 170 at
                                ' the candidate's Top.
                                If triangle10_2.Top - ctrl.Top <= 10 And triangle10_2.Top - ctrl.Top >= -10 And triangle10_2.Left - (ctrl.Left - 30) <= 10 And triangle10_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre2g = chiffreg

                                        triangle10_2.Top = ctrl.Top

                                        triangle10_2.Left = ctrl.Left - 30

                                        triangle10_2.Enabled = False

                                        trg2 = 1

                                        ' gauche is set to 1 only on this placement; this method
                                        ' neither reads nor resets it.
                                        gauche = 1


                                    Else

                                        ' As in the first scan, a mismatch inside the window sends
                                        ' the piece home and ends the handler without touching
                                        ' Enabled.
                                        triangle10_2.Top = triangle10_1.Top

                                        triangle10_2.Left = triangle10_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next


                Next

            Next

            ' The second neighbour for this placement sits on the left, exactly 30 pixels back at
            ' the same Top. Its d edge is tested with couleur 1 or 4 and supplies chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' Compared with the first placement the sides are swapped,
                                    ' because the piece now sits to the left of the candidate it
                                    ' snapped to, and the further neighbour is another 30 pixels
                                    ' to the left.
                                    If triangle10_2.Left - 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Tests the upper neighbour exactly as in the first placement.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle()

                                    If triangle10_2.Top - 53 = ctrl3.Top And triangle10_2.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            Call chiffrage()

                                            ' chiffre4b is also written by the first placement.
                                            ' Only one placement gets this far per release, so the
                                            ' two uses never mix.
                                            chiffre4b = chiffreb

                                            trh2 = 1


                                        Else

                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Same overlap rejection as after the first placement, re-enabling the piece and
            ' sending it home when the slot is already taken.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                                    triangle10_2.Enabled = True

                                    triangle10_2.Top = triangle10_1.Top

                                    triangle10_2.Left = triangle10_1.Left

                                    triangle10_2.Enabled = True

                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The second window mirrors the first with the sides swapped. Row 1 pairs chiffre2g
            ' from the right-hand piece with chiffre1d, row 2 pairs chiffre3d from the left-hand
            ' piece with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then


                calculseula = New calculseul

                calculseula.Show()

                If operation = 1 Then


                    calculseula.chiffre1.Text = chiffre2g

                    calculseula.chiffre2.Text = chiffre1d

                    calculseula.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calculseula.chiffre1.Text = chiffre2g

                        calculseula.chiffre2.Text = chiffre1d

                    Else

                        calculseula.chiffre1.Text = chiffre1d

                        calculseula.chiffre2.Text = chiffre2g

                    End If


                    calculseula.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseula.chiffre1.Text = chiffre2g

                        calculseula.chiffre2.Text = chiffre1d

                    Else

                        calculseula.chiffre1.Text = chiffre1d

                        calculseula.chiffre2.Text = chiffre2g


                    End If

                    calculseula.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calculseula.chiffre1.Text = chiffre2g

                        calculseula.chiffre2.Text = chiffre1d

                    Else

                        calculseula.chiffre1.Text = chiffre1d

                        calculseula.chiffre2.Text = chiffre2g

                    End If
                    calculseula.signe1.Text = ":"

                End If

                ' trd2 and trh2 drive rows 2 and 3 here in the same way trd1 and trh1 drive the
                ' first window.
                If trd2 = 1 Then

                    If operation = 1 Then


                        calculseula.chiffre3.Text = chiffre3d

                        calculseula.chiffre4.Text = chiffre1g

                        calculseula.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculseula.chiffre3.Text = chiffre3d

                            calculseula.chiffre4.Text = chiffre1g

                        Else

                            calculseula.chiffre3.Text = chiffre1g

                            calculseula.chiffre4.Text = chiffre3d

                        End If


                        calculseula.signe2.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseula.chiffre3.Text = chiffre3d

                            calculseula.chiffre4.Text = chiffre1g

                        Else

                            calculseula.chiffre3.Text = chiffre1g

                            calculseula.chiffre4.Text = chiffre3d

                        End If

                        calculseula.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculseula.chiffre3.Text = chiffre3d

                            calculseula.chiffre4.Text = chiffre1g

                        Else

                            calculseula.chiffre3.Text = chiffre1g

                            calculseula.chiffre4.Text = chiffre3d

                        End If

                        calculseula.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then


                        calculseula.chiffre5.Text = chiffre4b

                        calculseula.chiffre6.Text = chiffre1h

                        calculseula.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            calculseula.chiffre5.Text = chiffre4b

                            calculseula.chiffre6.Text = chiffre1h

                        Else

                            calculseula.chiffre5.Text = chiffre1h

                            calculseula.chiffre6.Text = chiffre4b

                        End If

                        calculseula.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseula.chiffre5.Text = chiffre4b

                            calculseula.chiffre6.Text = chiffre1h

                        Else

                            calculseula.chiffre5.Text = chiffre1h

                            calculseula.chiffre6.Text = chiffre4b

                        End If
                        calculseula.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            calculseula.chiffre5.Text = chiffre4b

                            calculseula.chiffre6.Text = chiffre1h

                        Else

                            calculseula.chiffre5.Text = chiffre1h

                            calculseula.chiffre6.Text = chiffre4b

                        End If

                        calculseula.signe3.Text = ":"

                    End If

                End If

                ' Missing neighbours blank their rows, and the total when both are missing,
                ' exactly as in the first window.
                If trd2 = 0 Then

                    calculseula.chiffre3.Text = "/"

                    calculseula.chiffre4.Text = "/"

                    calculseula.resultat2.Text = "/"

                    calculseula.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calculseula.chiffre5.Text = "/"

                    calculseula.chiffre6.Text = "/"

                    calculseula.resultat3.Text = "/"

                    calculseula.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    calculseula.total.Text = "/"

                    calculseula.total.Enabled = False

                End If


                ' The multiplier labels follow the same rule as in the first window, covering row
                ' 1 always and rows 2 and 3 only when their neighbour was found.
                If chiffremultiple = 1 Then

                    calculseula.m1.Text = nombrechiffre & " x"

                    calculseula.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calculseula.m3.Text = nombrechiffre & " x"

                        calculseula.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calculseula.m5.Text = nombrechiffre & " x"

                        calculseula.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If

        End If



        ' Third placement, tried only when neither side placement snapped. The piece is hung 53
        ' pixels below a placed candidate, and the candidate's b edge is tested.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' The socle1 limit applies here too, but only to this first scan of
                            ' the branch and not to the neighbour scans.
                            If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle()

                                ' The window is ±10 pixels around the slot 53 pixels below the
                                ' candidate at the same Left. For example, a candidate at Top 100,
                                ' Left 200 and a drop at Top 160, Left 195 give 160 - 100 - 53 = 7
                                ' and -5, so the piece snaps to Top 153, Left 200.
                                If triangle10_2.Top - ctrl.Top - 53 <= 10 And triangle10_2.Top - ctrl.Top - 53 >= -10 And triangle10_2.Left - ctrl.Left <= 10 And triangle10_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre2b = chiffreb

                                        ' Snapping uses the same 53-pixel offset that the
                                        ' neighbour scans use to find a piece above, so the
                                        ' candidate is also this piece's upper neighbour.
                                        triangle10_2.Top = ctrl.Top + 53

                                        triangle10_2.Left = ctrl.Left

                                        triangle10_2.Enabled = False

                                        trg3 = 1


                                    Else

                                        ' A mismatch inside the window sends the piece home and
                                        ' ends the handler, as in the other snap scans.
                                        triangle10_2.Top = triangle10_1.Top

                                        triangle10_2.Left = triangle10_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next


                Next

            Next


            ' Once hung, the piece looks for a left neighbour at Left - 30 (d edge, couleur 1 or
            ' 4, stored in chiffre3d). It then looks for a right neighbour at Left + 30 (g edge,
            ' couleur 3 or 4, stored in chiffre4g).
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle10_2.Left - 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            ' A mismatch on a neighbour undoes the hang: the piece
                                            ' goes home re-enabled and no window opens.
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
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

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If triangle10_2.Left + 30 = ctrl3.Left And triangle10_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1


                                        Else

                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Overlap check again. It sits inside this branch, so it runs only when the first two
            ' placements snapped nothing.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                                    triangle10_2.Enabled = True

                                    triangle10_2.Top = triangle10_1.Top

                                    triangle10_2.Left = triangle10_1.Left

                                    triangle10_2.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Third window. Row 1 pairs the upper piece's chiffre2b with chiffre1h, row 2 the left
        ' piece's chiffre3d with chiffre1g, and row 3 the right piece's chiffre4g with chiffre1d.
        ' operation, the "/" placeholders and the multiplier labels behave as in the other
        ' windows.
        If trg3 = 1 Then

            calculseulb = New calculseul

            calculseulb.Show()


            If operation = 1 Then


                calculseulb.chiffre1.Text = chiffre2b

                calculseulb.chiffre2.Text = chiffre1h

                calculseulb.signe1.Text = "+"


            ElseIf operation = 2 Then

                If chiffre2b > chiffre1h Then

                    calculseulb.chiffre1.Text = chiffre2b

                    calculseulb.chiffre2.Text = chiffre1h

                Else

                    calculseulb.chiffre1.Text = chiffre1h

                    calculseulb.chiffre2.Text = chiffre2b

                End If


                calculseulb.signe1.Text = "-"


            ElseIf operation = 3 Then

                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calculseulb.chiffre1.Text = chiffre2b

                    calculseulb.chiffre2.Text = chiffre1h

                Else

                    calculseulb.chiffre1.Text = chiffre1h

                    calculseulb.chiffre2.Text = chiffre2b


                End If

                calculseulb.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2b > chiffre1h Then

                    calculseulb.chiffre1.Text = chiffre2b

                    calculseulb.chiffre2.Text = chiffre1h

                Else

                    calculseulb.chiffre1.Text = chiffre1h

                    calculseulb.chiffre2.Text = chiffre2b

                End If

                calculseulb.signe1.Text = ":"

            End If

            If trd3 = 1 Then

                If operation = 1 Then


                    calculseulb.chiffre3.Text = chiffre3d

                    calculseulb.chiffre4.Text = chiffre1g

                    calculseulb.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3d > chiffre1g Then

                        calculseulb.chiffre3.Text = chiffre3d

                        calculseulb.chiffre4.Text = chiffre1g

                    Else

                        calculseulb.chiffre3.Text = chiffre1g

                        calculseulb.chiffre4.Text = chiffre3d

                    End If


                    calculseulb.signe2.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseulb.chiffre3.Text = chiffre3d

                        calculseulb.chiffre4.Text = chiffre1g

                    Else

                        calculseulb.chiffre3.Text = chiffre1g

                        calculseulb.chiffre4.Text = chiffre3d

                    End If

                    calculseulb.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3d > chiffre1g Then

                        calculseulb.chiffre3.Text = chiffre3d

                        calculseulb.chiffre4.Text = chiffre1g

                    Else

                        calculseulb.chiffre3.Text = chiffre1g

                        calculseulb.chiffre4.Text = chiffre3d

                    End If

                    calculseulb.signe2.Text = ":"

                End If

            End If

            If trh3 = 1 Then

                If operation = 1 Then


                    calculseulb.chiffre5.Text = chiffre4g

                    calculseulb.chiffre6.Text = chiffre1d

                    calculseulb.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4g > chiffre1d Then

                        calculseulb.chiffre5.Text = chiffre4g

                        calculseulb.chiffre6.Text = chiffre1d

                    Else

                        calculseulb.chiffre5.Text = chiffre1d

                        calculseulb.chiffre6.Text = chiffre4g

                    End If

                    calculseulb.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseulb.chiffre5.Text = chiffre4g

                        calculseulb.chiffre6.Text = chiffre1d

                    Else

                        calculseulb.chiffre5.Text = chiffre1d

                        calculseulb.chiffre6.Text = chiffre4g

                    End If
                    calculseulb.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4g > chiffre1d Then

                        calculseulb.chiffre5.Text = chiffre4g

                        calculseulb.chiffre6.Text = chiffre1d

                    Else

                        calculseulb.chiffre5.Text = chiffre1d

                        calculseulb.chiffre6.Text = chiffre4g

                    End If

                    calculseulb.signe3.Text = ":"

                End If

            End If

            If trd3 = 0 Then

                calculseulb.chiffre3.Text = "/"

                calculseulb.chiffre4.Text = "/"

                calculseulb.resultat2.Text = "/"

                calculseulb.resultat2.Enabled = False

            End If

            If trh3 = 0 Then

                calculseulb.chiffre5.Text = "/"

                calculseulb.chiffre6.Text = "/"

                calculseulb.resultat3.Text = "/"

                calculseulb.resultat3.Enabled = False


            End If

            If trd3 = 0 And trh3 = 0 Then

                calculseulb.total.Text = "/"

                calculseulb.total.Enabled = False


            End If

            If chiffremultiple = 1 Then

                calculseulb.m1.Text = nombrechiffre & " x"

                calculseulb.m2.Text = nombrechiffre & " x"

                If trd3 = 1 Then

                    calculseulb.m3.Text = nombrechiffre & " x"

                    calculseulb.m4.Text = nombrechiffre & " x"

                End If

                If trh3 = 1 Then

                    calculseulb.m5.Text = nombrechiffre & " x"

                    calculseulb.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' Reached when no placement snapped, whether the drop was too low relative to socle1 or
        ' away from every slot. The piece goes back to triangle10_1's position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then


            triangle10_2.Top = triangle10_1.Top

            triangle10_2.Left = triangle10_1.Left

        End If


        ' Counts the release as one placed piece and shows the tally in compteur. Refused drops
        ' leave through Exit Sub before this point, so only successful snaps are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
