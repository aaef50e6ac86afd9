' Handles the release of a draggable triangle piece on the board. The piece is tested against
' already placed pieces in Panel1 in three attachment patterns, tried in order: beside to the
' right, beside to the left, then below. A match snaps the piece into place, disables it and reads
' the numbers of up to two more neighbours. It then opens one calculseul form showing the number
' pairs to combine. Each helper call relies on form-level state: a key is written to couleur1 or
' chiffre before calling couleur_triangle or chiffrage, and couleur or chiffred/chiffreg/chiffreb
' are read afterwards.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle59_4. A rejected drop sends the piece back to the
    ''' position of triangle59_1 and leaves the handler early. An accepted drop fills at most one
    ''' calculseul form, because each later pattern only runs when the earlier flags are still 0. It
    ''' also increments the placed-piece counter.
    ''' </summary>
    Private Sub triangle59_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_4.MouseUpEvent

        ' One form variable per attachment pattern: df for the right-side match, df2 for the
        ' left-side match, df3 for the match below. Only the one for the matching pattern is ever
        ' created.
        Dim df As calculseul
        Dim df2 As calculseul

        Dim df3 As calculseul

        ' A right release swaps in triangle59_5 and brings it to the front so it draws over
        ' overlapping controls in Panel1. The rest of the handler does not run against triangle59_4.
        If e.button = 2 Then

            triangle59_4.Visible = False
            triangle59_5.Visible = True

            triangle59_5.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A release with any button value other than 1 or
        ' 2 still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These flags live outside this handler, so they are zeroed on every release. Otherwise a
        ' match from an earlier drop would leak into the tests and form filling below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own three numbers are fixed here. Each one is the second operand of the row
        ' built from the neighbour on the matching side, for example chiffre1g with chiffre2d in
        ' the first pattern.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1h = 9
        ' Placed pieces are found by name, "triangle" & a & "_" & b with a from 1 to 61 and odd b
        ' (1, 3, 5). For every candidate name the whole Panel1.Controls collection is scanned, so
        ' the cost grows with 183 names times the control count.
        For a = 1 To 61
            For b = 1 To 5 Step +2

                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' A disabled control counts as a placed piece, since a successful drop
                        ' disables the piece it snaps. The height test only lets a drop count when
                        ' the piece's Top is more than one triangle height above socle1.
                        If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from character 9 skips the eight letters of "triangle", and 12
                            ' is only an upper bound on the length. So "triangle12_3" gives "12_3"
                            ' and the key becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called after couleur1 is set, and couleur is
                            ' tested right after, so the assignment must stay before the call.
                            couleur_triangle()


                            ' The drop counts if the piece lies within 10 pixels, on both axes, of
                            ' the slot 30 pixels right of the placed control. Example: ctrl at Top
                            ' 195, Left 100 gives a slot at Left 130; a drop at Top 200, Left 135
                            ' gives differences of 5 and 5, so it matches.
                            If triangle59_4.Top - ctrl.Top <= 10 And triangle59_4.Top - ctrl.Top >= -10 And triangle59_4.Left - (ctrl.Left + 30) <= 10 And triangle59_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' On this side only colour codes 3 and 4 accept a neighbour; any
                                ' other code is a mismatched edge and rejects the drop.
                                If couleur = 3 Or couleur = 4 Then

                                    ' The same key is handed to chiffrage, and the value it leaves
                                    ' in chiffred becomes the neighbour's operand.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters because the neighbour
                                    ' checks and the overlap check below compare positions with
                                    ' exact equality, not a tolerance.
                                    triangle59_4.Top = ctrl.Top
                                    triangle59_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. This is why the overlap
                                    ' scan below has to skip triangle59_4 by name.
                                    triangle59_4.Enabled = False
                                    ' The scan does not stop at the first match. A later matching
                                    ' control overwrites chiffre2d and the snapped position, and
                                    ' its proximity test uses the already snapped coordinates.
                                    trg1 = 1

                                Else
                                    ' A wrong colour code sends the piece back to where
                                    ' triangle59_1 sits and ends the handler. No form is opened
                                    ' and the counter is unchanged.
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    Exit Sub

                                End If
                            End If


                        End If

                    End If

                Next
            Next b
        Next a


        ' Once snapped, the piece may also touch a placed control 30 pixels to its right. That
        ' second neighbour supplies the middle row of the calculation.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step +2


                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then


                                ' The neighbour to the right is keyed with suffix "g", the
                                ' counterpart of the "d" suffix read in the first scan.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality holds here only because the piece was snapped
                                ' just above. Example: a piece snapped to Left 130, Top 195
                                ' matches a control at Left 160, Top 195.
                                If triangle59_4.Left + 30 = ctrl2.Left And triangle59_4.Top = ctrl2.Top Then


                                    ' Any colour code from 1 to 4 is accepted on this edge; any
                                    ' other value rejects the whole drop even though the primary
                                    ' match already succeeded.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection comes after the snap disabled the piece,
                                        ' so it must re-enable it as well as move it back, or the
                                        ' piece could no longer be dragged.
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        triangle59_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If


                            End If


                        End If
                    Next
                Next d
            Next c
        End If

        ' The third neighbour is a placed control exactly 53 pixels above the snapped piece in the
        ' same column. It feeds the third row.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step +2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                ' Example: a piece snapped at Top 195, Left 130 matches a control
                                ' at Top 142, Left 130.
                                If triangle59_4.Top - 53 = ctrl3.Top And triangle59_4.Left = ctrl3.Left Then

                                    ' Only colour codes 2 and 4 accept a neighbour above; other
                                    ' codes reject and reset the piece.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        triangle59_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If


                            End If


                        End If
                    Next
                Next g
            Next f
        End If
        ' Before any form opens, the piece must not sit exactly on a placed even-numbered control
        ' (b = 2, 4, 6). triangle59_4 is itself even-numbered, hence the name exclusion in the
        ' test.
        For h = 1 To 61

            For i = 2 To 6 Step +2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            ' Exact equality is enough here because a placed piece sits on a
                            ' snapped position. Without the name check the piece, disabled by the
                            ' snap, would always collide with itself.
                            If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                triangle59_4.Enabled = True
                                triangle59_4.Top = triangle59_1.Top
                                triangle59_4.Left = triangle59_1.Left

                                triangle59_4.Enabled = True


                                Exit Sub


                            End If

                        End If


                    End If

                Next
            Next i
        Next h

        ' Each successful right-side drop opens a new calculseul form. Each of its three rows is a
        ' number pair with an operator.
        If trg1 = 1 Then
            df = New calculseul
            df.Show()

            ' operation picks the operator: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other
            ' value leaves the first row's operands and sign unset.
            If operation = 1 Then
                df.chiffre1.Text = chiffre2d
                df.chiffre2.Text = chiffre1g
                df.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. Example: chiffre2d 7 and chiffre1g
                ' 3 show 7 - 3, while chiffre2d 2 shows 3 - 2. With equal values the Else branch
                ' is taken, which shows the same numbers anyway.
                If chiffre2d > chiffre1g Then
                    df.chiffre1.Text = chiffre2d
                    df.chiffre2.Text = chiffre1g
                Else
                    df.chiffre1.Text = chiffre1g
                    df.chiffre2.Text = chiffre2d
                End If

                df.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. It picks which
                ' operand of the product is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    df.chiffre1.Text = chiffre2d
                    df.chiffre2.Text = chiffre1g
                Else
                    df.chiffre1.Text = chiffre1g
                    df.chiffre2.Text = chiffre2d
                End If
                df.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first, the same as subtraction.
                If chiffre2d > chiffre1g Then
                    df.chiffre1.Text = chiffre2d
                    df.chiffre2.Text = chiffre1g
                Else
                    df.chiffre1.Text = chiffre1g
                    df.chiffre2.Text = chiffre2d
                End If

                df.signe1.Text = ":"

            End If

            ' The second row is filled only when the neighbour to the right was found. It pairs
            ' that neighbour's chiffre3g with this piece's chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    df.chiffre3.Text = chiffre3g
                    df.chiffre4.Text = chiffre1d
                    df.signe2.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        df.chiffre3.Text = chiffre3g
                        df.chiffre4.Text = chiffre1d
                    Else
                        df.chiffre3.Text = chiffre1d
                        df.chiffre4.Text = chiffre3g
                    End If
                    df.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        df.chiffre3.Text = chiffre3g
                        df.chiffre4.Text = chiffre1d
                    Else
                        df.chiffre3.Text = chiffre1d
                        df.chiffre4.Text = chiffre3g
                    End If
                    df.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        df.chiffre3.Text = chiffre3g
                        df.chiffre4.Text = chiffre1d
                    Else
                        df.chiffre3.Text = chiffre1d
                        df.chiffre4.Text = chiffre3g
                    End If
                    df.signe2.Text = ":"
                End If
            End If

            ' The third row uses the neighbour above, chiffre4b, against this piece's chiffre1h,
            ' following the same operator rules as the first row.
            If trh1 = 1 Then
                If operation = 1 Then
                    df.chiffre5.Text = chiffre4b
                    df.chiffre6.Text = chiffre1h
                    df.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        df.chiffre5.Text = chiffre4b
                        df.chiffre6.Text = chiffre1h
                    Else
                        df.chiffre5.Text = chiffre1h
                        df.chiffre6.Text = chiffre4b
                    End If
                    df.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        df.chiffre5.Text = chiffre4b
                        df.chiffre6.Text = chiffre1h
                    Else
                        df.chiffre5.Text = chiffre1h
                        df.chiffre6.Text = chiffre4b
                    End If
                    df.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        df.chiffre5.Text = chiffre4b
                        df.chiffre6.Text = chiffre1h
                    Else
                        df.chiffre5.Text = chiffre1h
                        df.chiffre6.Text = chiffre4b
                    End If
                    df.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" and disable their result box, so only the rows in
            ' use can be answered.
            If trd1 = 0 Then
                df.chiffre3.Text = "/"
                df.chiffre4.Text = "/"
                df.resultat2.Text = "/"
                df.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                df.chiffre5.Text = "/"
                df.chiffre6.Text = "/"
                df.resultat3.Text = "/"
                df.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent, because a single row
            ' has nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                df.total.Text = "/"
                df.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand in use gets a prefix label of nombrechiffre
            ' followed by " x". Rows left unused keep their labels.
            If chiffremultiple = 1 Then
                df.m1.Text = nombrechiffre & " x"
                df.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    df.m3.Text = nombrechiffre & " x"
                    df.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    df.m5.Text = nombrechiffre & " x"
                    df.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' The second pattern, tried only when the first did not attach, places the piece on the
        ' left side of a placed control. It reads the "g" edge of that control.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step +2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then



                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target slot is 30 pixels left of the placed control, with
                                ' the same 10-pixel tolerance. Example: ctrl at Left 100 gives a
                                ' slot at Left 70, so a drop at Left 64 (difference -6) matches.
                                If triangle59_4.Top - ctrl.Top <= 10 And triangle59_4.Top - ctrl.Top >= -10 And triangle59_4.Left - (ctrl.Left - 30) <= 10 And triangle59_4.Left - (ctrl.Left - 30) >= -10 Then


                                    ' On this edge any colour code from 1 to 4 accepts, like the
                                    ' "g" check of the first pattern.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_4.Top = ctrl.Top
                                        triangle59_4.Left = ctrl.Left - 30
                                        triangle59_4.Enabled = False
                                        ' gauche is set only by this pattern and is never cleared
                                        ' in this handler.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        Exit Sub
                                    End If


                                End If


                            End If

                        End If

                    Next
                Next b
            Next a



            ' The second neighbour for this pattern is the placed control 30 pixels to the piece's
            ' left. It is read through its "d" edge.
            If trg2 = 1 Then


                For c = 1 To 61

                    For d = 1 To 5 Step +2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: a piece snapped to Left 70 matches a control at
                                    ' Left 40 on the same Top.
                                    If triangle59_4.Left - 30 = ctrl2.Left And triangle59_4.Top = ctrl2.Top Then


                                        ' Only colour codes 3 or 4 accept here, the same rule as
                                        ' every other "d" edge check in this handler.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If


                                End If


                            End If
                        Next
                    Next d
                Next c
            End If

            ' The control 53 pixels above is checked exactly as in the first pattern and writes
            ' the same chiffre4b variable.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step +2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()



                                    If triangle59_4.Top - 53 = ctrl3.Top And triangle59_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If


                                End If


                            End If
                        Next
                    Next g
                Next f
            End If


            ' The overlap scan is repeated for this pattern, because the snap above may have
            ' placed the piece on another piece's position.
            For h = 1 To 61

                For i = 2 To 6 Step +2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then


                                If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                    triangle59_4.Enabled = True
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    triangle59_4.Enabled = True
                                    Exit Sub
                                End If


                            End If


                        End If

                    Next
                Next i
            Next h

            ' The left-side form pairs chiffre2g with chiffre1d in the first row, the reverse
            ' sides of the first pattern.
            If trg2 = 1 Then
                df2 = New calculseul
                df2.Show()


                If operation = 1 Then
                    df2.chiffre1.Text = chiffre2g
                    df2.chiffre2.Text = chiffre1d
                    df2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        df2.chiffre1.Text = chiffre2g
                        df2.chiffre2.Text = chiffre1d
                    Else
                        df2.chiffre1.Text = chiffre1d
                        df2.chiffre2.Text = chiffre2g
                    End If
                    df2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        df2.chiffre1.Text = chiffre2g
                        df2.chiffre2.Text = chiffre1d
                    Else
                        df2.chiffre1.Text = chiffre1d
                        df2.chiffre2.Text = chiffre2g
                    End If
                    df2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        df2.chiffre1.Text = chiffre2g
                        df2.chiffre2.Text = chiffre1d
                    Else
                        df2.chiffre1.Text = chiffre1d
                        df2.chiffre2.Text = chiffre2g
                    End If

                    df2.signe1.Text = ":"


                End If

                ' The second row pairs the left neighbour's chiffre3d with this piece's chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then

                        df2.chiffre3.Text = chiffre3d
                        df2.chiffre4.Text = chiffre1g
                        df2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            df2.chiffre3.Text = chiffre3d
                            df2.chiffre4.Text = chiffre1g
                        Else
                            df2.chiffre3.Text = chiffre1g
                            df2.chiffre4.Text = chiffre3d
                        End If
                        df2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            df2.chiffre3.Text = chiffre3d
                            df2.chiffre4.Text = chiffre1g
                        Else
                            df2.chiffre3.Text = chiffre1g
                            df2.chiffre4.Text = chiffre3d
                        End If
                        df2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            df2.chiffre3.Text = chiffre3d
                            df2.chiffre4.Text = chiffre1g
                        Else
                            df2.chiffre3.Text = chiffre1g
                            df2.chiffre4.Text = chiffre3d
                        End If
                        df2.signe2.Text = ":"


                    End If
                End If

                ' The third row reuses chiffre4b and chiffre1h, just as the first pattern does for
                ' the control above.
                If trh2 = 1 Then

                    If operation = 1 Then
                        df2.chiffre5.Text = chiffre4b
                        df2.chiffre6.Text = chiffre1h
                        df2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            df2.chiffre5.Text = chiffre4b
                            df2.chiffre6.Text = chiffre1h
                        Else
                            df2.chiffre5.Text = chiffre1h
                            df2.chiffre6.Text = chiffre4b
                        End If
                        df2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            df2.chiffre5.Text = chiffre4b
                            df2.chiffre6.Text = chiffre1h
                        Else
                            df2.chiffre5.Text = chiffre1h
                            df2.chiffre6.Text = chiffre4b
                        End If
                        df2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            df2.chiffre5.Text = chiffre4b
                            df2.chiffre6.Text = chiffre1h
                        Else
                            df2.chiffre5.Text = chiffre1h
                            df2.chiffre6.Text = chiffre4b
                        End If
                        df2.signe3.Text = ":"


                    End If
                End If
                ' The placeholder and disabling rules match the first form, using this pattern's
                ' own trd2 and trh2 flags.
                If trd2 = 0 Then
                    df2.chiffre3.Text = "/"
                    df2.chiffre4.Text = "/"
                    df2.resultat2.Text = "/"
                    df2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    df2.chiffre5.Text = "/"
                    df2.chiffre6.Text = "/"
                    df2.resultat3.Text = "/"
                    df2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    df2.total.Text = "/"
                    df2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    df2.m1.Text = nombrechiffre & " x"
                    df2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        df2.m3.Text = nombrechiffre & " x"
                        df2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        df2.m5.Text = nombrechiffre & " x"
                        df2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third pattern runs only when neither side attached. It places the piece 53 pixels
        ' below a placed control in the same column.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step +2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' The test subtracts 53 from the vertical gap. Example: ctrl at
                                ' Top 142, Left 130 and a drop at Top 200, Left 126 give
                                ' differences of 5 and -4, so it matches and the piece snaps to
                                ' Top 195, Left 130.
                                If triangle59_4.Top - ctrl.Top - 53 <= 10 And triangle59_4.Top - ctrl.Top - 53 >= -10 And triangle59_4.Left - ctrl.Left <= 10 And triangle59_4.Left - ctrl.Left >= -10 Then

                                    ' A piece below needs colour code 2 or 4 on the placed
                                    ' control's "b" edge.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle59_4.Top = ctrl.Top + 53
                                        triangle59_4.Left = ctrl.Left
                                        triangle59_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        Exit Sub
                                    End If

                                End If


                            End If


                        End If
                    Next
                Next b
            Next a



            ' With the piece hanging below, its side neighbours feed the second and third rows:
            ' the control to the left through "d" and the control to the right through "g".
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step +2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The left neighbour must sit exactly 30 pixels left on the
                                    ' same Top. It fills chiffre3d, the same variable the second
                                    ' pattern uses.
                                    If triangle59_4.Left - 30 = ctrl2.Left And triangle59_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If


                                End If


                            End If
                        Next
                    Next d
                Next c
            End If

            ' The right-hand neighbour is checked last and fills chiffre4g. So in this pattern the
            ' third row comes from a side neighbour, not from one above.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step +2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    ' Example: a piece snapped to Left 130, Top 195 matches a
                                    ' control at Left 160, Top 195. Codes 1 to 4 accept.
                                    If triangle59_4.Left + 30 = ctrl3.Left And triangle59_4.Top = ctrl3.Top Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If


                                End If


                            End If
                        Next
                    Next g
                Next f
            End If


            ' The overlap scan runs again, so a piece snapped below a control cannot rest on an
            ' already placed even-numbered piece.
            For h = 1 To 61

                For i = 2 To 6 Step +2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                    triangle59_4.Enabled = True
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    triangle59_4.Enabled = True
                                    Exit Sub
                                End If


                            End If


                        End If

                    Next
                Next i
            Next h

            ' The third form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                df3 = New calculseul
                df3.Show()
                If operation = 1 Then
                    df3.chiffre1.Text = chiffre2b
                    df3.chiffre2.Text = chiffre1h
                    df3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        df3.chiffre1.Text = chiffre2b
                        df3.chiffre2.Text = chiffre1h
                    Else
                        df3.chiffre1.Text = chiffre1h
                        df3.chiffre2.Text = chiffre2b
                    End If
                    df3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        df3.chiffre1.Text = chiffre2b
                        df3.chiffre2.Text = chiffre1h
                    Else
                        df3.chiffre1.Text = chiffre1h
                        df3.chiffre2.Text = chiffre2b
                    End If
                    df3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        df3.chiffre1.Text = chiffre2b
                        df3.chiffre2.Text = chiffre1h
                    Else
                        df3.chiffre1.Text = chiffre1h
                        df3.chiffre2.Text = chiffre2b
                    End If
                    df3.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        df3.chiffre3.Text = chiffre3d
                        df3.chiffre4.Text = chiffre1g
                        df3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            df3.chiffre3.Text = chiffre3d
                            df3.chiffre4.Text = chiffre1g
                        Else
                            df3.chiffre3.Text = chiffre1g
                            df3.chiffre4.Text = chiffre3d
                        End If
                        df3.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            df3.chiffre3.Text = chiffre3d
                            df3.chiffre4.Text = chiffre1g
                        Else
                            df3.chiffre3.Text = chiffre1g
                            df3.chiffre4.Text = chiffre3d
                        End If
                        df3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            df3.chiffre3.Text = chiffre3d
                            df3.chiffre4.Text = chiffre1g
                        Else
                            df3.chiffre3.Text = chiffre1g
                            df3.chiffre4.Text = chiffre3d
                        End If
                        df3.signe2.Text = ":"


                    End If
                End If
                ' The third row here compares chiffre4g with chiffre1d, putting the larger first
                ' for "-" and ":".
                If trh3 = 1 Then
                    If operation = 1 Then
                        df3.chiffre5.Text = chiffre4g
                        df3.chiffre6.Text = chiffre1d
                        df3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            df3.chiffre5.Text = chiffre4g
                            df3.chiffre6.Text = chiffre1d
                        Else
                            df3.chiffre5.Text = chiffre1d
                            df3.chiffre6.Text = chiffre4g
                        End If
                        df3.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            df3.chiffre5.Text = chiffre4g
                            df3.chiffre6.Text = chiffre1d
                        Else
                            df3.chiffre5.Text = chiffre1d
                            df3.chiffre6.Text = chiffre4g
                        End If
                        df3.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            df3.chiffre5.Text = chiffre4g
                            df3.chiffre6.Text = chiffre1d
                        Else
                            df3.chiffre5.Text = chiffre1d
                            df3.chiffre6.Text = chiffre4g
                        End If
                        df3.signe3.Text = ":"



                    End If
                End If
                ' The same placeholder rules apply, driven by trd3 and trh3.
                If trd3 = 0 Then
                    df3.chiffre3.Text = "/"
                    df3.chiffre4.Text = "/"
                    df3.resultat2.Text = "/"
                    df3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    df3.chiffre5.Text = "/"
                    df3.chiffre6.Text = "/"
                    df3.resultat3.Text = "/"
                    df3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    df3.total.Text = "/"
                    df3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    df3.m1.Text = nombrechiffre & " x"
                    df3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        df3.m3.Text = nombrechiffre & " x"
                        df3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        df3.m5.Text = nombrechiffre & " x"
                        df3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' With no pattern matched the piece was never disabled, so moving it back to
        ' triangle59_1's position is enough to make it draggable again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_4.Top = triangle59_1.Top
            triangle59_4.Left = triangle59_1.Left


        End If

        ' The counter only grows on an accepted drop. Every rejection path leaves the handler
        ' before this point, so a refused piece is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
