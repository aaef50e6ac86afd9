Partial Public Class jeua2
    Inherits Form

    Private Sub triangle26_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_6.MouseUpEvent
        ' Button 2 is the right button. This piece is hidden and triangle26_1 is shown in front of
        ' it, and the placement checks below do not run.
        If e.button = 2 Then
            triangle26_6.Visible = False
            triangle26_1.Visible = True
            triangle26_1.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown; any other button besides 2 still falls through
        ' to the placement checks below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These join flags are form-level and keep their values between events, so they are
        ' cleared on every release; without this, a join from an earlier drop would make the later
        ' blocks open a window for a piece that touched nothing. For each attempt n, trgn marks
        ' the snap itself and trdn and trhn mark the two further neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three numbers this piece carries, one per side: chiffre1g on its left,
        ' chiffre1d on its right and chiffre1h on its top, judged by the offsets they are paired
        ' with below. For example, with operation 1, a left-side join against a neighbour whose d
        ' value is 3 produces the row 3 + 8.
        chiffre1g = 8
        chiffre1d = 4
        chiffre1h = 5


        ' First attempt: snap the piece just to the right of a placed piece. Only names ending _1,
        ' _3 or _5 for rows 1 to 61 are built, and each name is looked up by a full pass over
        ' Panel1.Controls, so one scan runs 183 passes; a name with no control simply matches
        ' nothing.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only when it is disabled, which is how a snapped
                        ' piece is marked. The test also needs this piece to sit above socle1.Top
                        ' minus triangle1_1.Height; for example, with socle1.Top 400 and a height
                        ' of 50, a piece released at Top 360 skips this attempt.
                        If ctrl.Enabled = False And triangle26_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" yields "12_3" and couleur1 becomes "coul12_3d", the
                            ' key for that piece's d side.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle() reads couleur1 and leaves its answer in the
                            ' shared field couleur, so couleur1 must be set right before the call.
                            ' It runs for every disabled candidate, even those out of range, but
                            ' its answer is used only when the range test passes.
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the spot 30 to the right
                            ' of the candidate. For example, a candidate at Left 100, Top 200 and
                            ' a piece at Left 125, Top 207 give -5 and 7, both in range.
                            If triangle26_6.Top - ctrl.Top <= 10 And triangle26_6.Top - ctrl.Top >= -10 And triangle26_6.Left - (ctrl.Left + 30) <= 10 And triangle26_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d side accepts colour code 2 or code 4. In the other scans
                                ' the g side accepts 1 and the b side accepts 3, and code 4 is
                                ' accepted on every side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage() takes the key in chiffre and answers through
                                    ' chiffred for a d key (chiffreg or chiffreb for the other
                                    ' suffixes). The value is copied into chiffre2d before a later
                                    ' call can overwrite it.
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour scans below
                                    ' use equality instead of a tolerance; the example above ends
                                    ' at Top 200, Left 130.
                                    triangle26_6.Top = ctrl.Top
                                    triangle26_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans test on other pieces. The loop keeps running after a
                                    ' match, and later checks use the snapped position.
                                    triangle26_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A piece in range whose d colour does not fit sends this
                                    ' piece back to triangle26_1's spot and ends the handler at
                                    ' once. No other join is tried and the counter is not touched.
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, look for a second placed piece exactly 30 to its right, whose g
        ' side then meets this piece's right side.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is required here, so a piece even one pixel off
                                ' the 30-wide step is ignored rather than rejected.
                                If triangle26_6.Left + 30 = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap also sets Enabled back to
                                        ' True, undoing the disable from the snap, so the returned
                                        ' piece is not left marked as placed.
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        triangle26_6.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third side for this attempt: a placed piece exactly 53 above, whose b side meets this
        ' piece's h side. For example, a piece at Top 253 looks for one at Top 200 with the same
        ' Left.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle26_6.Top - 53 = ctrl3.Top And triangle26_6.Left = ctrl3.Left Then

                                    ' Only code 3 or 4 allows this join; chiffre4b keeps the b
                                    ' value for the third row of the window.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        triangle26_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next
        End If


        ' Overlap test: a placed piece named with _2, _4 or _6 must not hold this piece's exact
        ' position. It runs even when nothing snapped, and it comes before the window and the
        ' counter, so a stacked piece produces neither.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name check keeps the piece from matching itself, since
                            ' triangle26_6 belongs to the even-numbered set and is disabled after
                            ' a snap.
                            If triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then
                                triangle26_6.Enabled = True
                                triangle26_6.Top = triangle26_1.Top
                                triangle26_6.Left = triangle26_1.Left
                                triangle26_6.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' Each successful first-attempt drop opens a new calculseul window. The window is shown
        ' before its fields are filled, and the text is written straight into its controls.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the arithmetic: 1 writes chr(43) '+', 2 chr(45) '-', 3 chr(120)
            ' 'x' and 4 chr(58) ':'; for any other value this block sets no row text. Row 1 pairs
            ' the left neighbour's d value with chiffre1g.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = chr(43)
            ElseIf operation = 2 Then
                ' Subtraction puts the value that compares greater first, so the row never asks
                ' for a smaller value minus a larger one; with a neighbour value of 3 and
                ' chiffre1g of 8 it reads 8 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = chr(45)

            ElseIf operation = 3 Then
                ' Multiplication order is a coin toss. Rnd() is below 1, so Int(2 * Rnd() + 1) is
                ' 1 or 2; for example, Rnd() of 0.7 gives Int(2.4) = 2, and chiffre1g goes first.
                ' Randomize reseeds from the system timer before each toss.
                Randomize()
                mul =  int (2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = chr(120)
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, written with ':' as
                ' the sign.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = chr(58)
            End If
            ' Row 2 exists only when a piece was found to the right. It pairs that piece's g value
            ' with chiffre1d under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = chr(43)
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = chr(45)
                ElseIf operation = 3 Then
                    Randomize()
                     mul = int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = chr(120)
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = chr(58)
                End If

            End If
            ' Row 3 pairs the b value of the piece above with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = chr(43)
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = chr(45)
                ElseIf operation = 3 Then
                    Randomize()
                     mul = int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = chr(120)
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = chr(58)
                End If

            End If
            ' Rows for sides with no neighbour are filled with "/" and their result boxes
            ' disabled, so only matched rows can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, which leaves a single
            ' calculation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand gets a multiplier label built from
            ' nombrechiffre; for example, 3 becomes "3 x". m1 and m2 are always set, and the
            ' others only for matched rows.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If


        ' Second attempt, tried only when the first did not snap: the piece goes 30 to the left of
        ' a placed piece, so its right side meets the candidate's g side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window, now centred on the candidate's Left minus
                                ' 30; for example, a candidate at Left 100 and a piece at Left 75
                                ' give 75 - 70 = 5.
                                If triangle26_6.Top - ctrl.Top <= 10 And triangle26_6.Top - ctrl.Top >= -10 And triangle26_6.Left - (ctrl.Left - 30) <= 10 And triangle26_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_6.Top = ctrl.Top
                                        triangle26_6.Left = ctrl.Left - 30
                                        triangle26_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this attempt and is not read
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The further neighbour is now looked for 30 to the left; its d side meets this
            ' piece's chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_6.Left - 30 = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third side again comes from a piece 53 above. chiffre4b is the same field the
            ' first attempt fills, but only one attempt can snap per release, so the values do not
            ' mix.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle26_6.Top - 53 = ctrl3.Top And triangle26_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The same overlap test as in the first attempt, repeated for the left-join position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then

                                    triangle26_6.Enabled = True
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    triangle26_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' Rows for a left join: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h, each under the same
            ' operation rules as the first window.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = chr(43)
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = chr(45)

                ElseIf operation = 3 Then
                    Randomize()
                     mul = int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = chr(120)
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = chr(58)
                End If

                ' Row 2 in this window comes from the left neighbour found after the snap.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = chr(43)
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = chr(45)
                    ElseIf operation = 3 Then
                        Randomize()
                       mul = int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = chr(120)
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = chr(58)
                    End If

                End If


                ' Row 3 comes from the piece above, exactly as in the first window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = chr(43)
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = chr(45)
                    ElseIf operation = 3 Then
                        Randomize()
                       mul = int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = chr(120)
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = chr(58)
                    End If

                End If
                ' Missing rows become "/" with disabled result boxes here, as in the first window.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' Third attempt, run only when neither horizontal join happened: the piece goes directly
        ' below a placed piece.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The candidate's b side is read here because it faces this piece's h
                            ' side.
                            If ctrl.Enabled = False And triangle26_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target spot is 53 below the candidate. For example, a
                                ' candidate at Top 200 and a piece at Top 250 give 250 - 200 - 53
                                ' = -3, which is in range, and the piece snaps to Top 253 at the
                                ' candidate's Left.
                                If triangle26_6.Top - ctrl.Top - 53 <= 10 And triangle26_6.Top - ctrl.Top - 53 >= -10 And triangle26_6.Left - ctrl.Left <= 10 And triangle26_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle26_6.Top = ctrl.Top + 53
                                        triangle26_6.Left = ctrl.Left
                                        triangle26_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a downward snap the side neighbours are searched: first a piece 30 to the
            ' left, whose d side meets chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_6.Left - 30 = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Next, a piece 30 to the right, whose g value lands in
                                    ' chiffre4g and is paired with chiffre1d in row 3.
                                    If triangle26_6.Left + 30 = ctrl3.Left And triangle26_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Overlap test for the downward position, with the same rules as the other two
            ' attempts.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then

                                    triangle26_6.Enabled = True
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    triangle26_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next
            ' Rows for a downward join: chiffre2b with chiffre1h, then chiffre3d with chiffre1g,
            ' then chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = chr(43)
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = chr(45)

                ElseIf operation = 3 Then
                    Randomize()
                     mul = int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = chr(120)
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = chr(58)
                End If

                ' Row 2 here pairs the left neighbour's d value with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = chr(43)
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = chr(45)
                    ElseIf operation = 3 Then
                        Randomize()
                         mul = int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = chr(120)
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = chr(58)
                    End If

                End If

                ' Row 3 pairs the right neighbour's g value with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = chr(43)
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = chr(45)
                    ElseIf operation = 3 Then
                        Randomize()
                         mul = int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = chr(120)
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = chr(58)
                    End If

                End If
                ' Unfilled rows are shown as "/" as in the other two windows.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If
        ' No attempt snapped, because no placed piece was in range or the height check failed, so
        ' the piece returns to triangle26_1's spot; this handler has not disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_6.Top = triangle26_1.Top
            triangle26_6.Left = triangle26_1.Left
        End If

        ' A flag can still be set here only after a completed join, since every rejection and
        ' overlap path exits earlier; compteurtriangle counts joins and compteur displays the
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
