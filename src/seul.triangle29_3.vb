' Handles the release of a dragged triangle29_3 piece on Panel1: it tries to snap the piece beside
' a piece already fixed on the board, checks the other sides it now touches, and on success opens
' a new calculseul window filled with arithmetic pairs built from the touching sides. Three
' placements are tried in a fixed order: right of an anchor, then left of one, then above one.
' Each later attempt runs only when the earlier ones found no anchor. Fixed pieces are recognised
' by Enabled = 0, and each side is named "coul" + piece suffix + side letter; couleur_triangle and
' chiffrage are driven through the shared couleur1/chiffre inputs and read back through couleur
' and chiffred/chiffreg/chiffreh. Every colour mismatch on a touching side, and every overlap,
' sends the piece to triangle29_2's position and leaves the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any button other than 2 runs the placement logic below, so a left release both clears the
    ''' drag flag and triggers snapping, colour checks, the result window and the counter.
    ''' </summary>
    Private Sub triangle29_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_3.MouseUpEvent

        ' Button 2 (right) swaps this piece for triangle29_4, brought to the front. The handler
        ' leaves, so the placement checks do not run for triangle29_3 after a right-button release.
        If e.button = 2 Then
            triangle29_3.Visible = False
            triangle29_4.Visible = True
            triangle29_4.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then

            ' Only a left release clears _mouseDown; the placement checks below still run for any
            ' other non-right button.
            _mouseDown = 0

        End If


        ' These nine flags are not declared in this handler, so they keep their values between
        ' calls; they are zeroed on every release so that matches from an earlier drop cannot open
        ' a result window or bump the counter for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Numbers carried on this piece's own g, d and b sides; one of them is always the partner
        ' operand in every row written to calculseul.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 3

        ' First attempt: find a fixed anchor so that this piece lands 30 px to its right. Only
        ' suffixes 2, 4 and 6 are tried, for prefixes 1 to 61, and each built name is found by a
        ' full pass over Panel1.Controls.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = 0 marks a piece already fixed; the Top bound keeps only pieces
                        ' whose top is more than one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then


                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' triangle12_4 gives coul12_4d, the name of that piece's d side; the
                            ' length 12 just takes whatever remains.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' Accepts a drop within 10 px each way of the slot at the anchor's
                            ' Left + 30 and same Top; for example an anchor at Left 100, Top 200
                            ' accepts Left 120 to 140 and Top 190 to 210.
                            If Me.triangle29_3.Top - ctrl.Top <= 10 And Me.triangle29_3.Top - ctrl.Top >= -10 And Me.triangle29_3.Left - (ctrl.Left + 30) <= 10 And Me.triangle29_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour 4 is accepted on every side; otherwise each side letter
                                ' needs its own code: d needs 1, g needs 2 and h needs 3.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage is given the same side name, and its number comes
                                    ' back in chiffred, kept as chiffre2d for the first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters because the neighbour and
                                    ' overlap checks that follow compare positions with exact
                                    ' equality.
                                    Me.triangle29_3.Top = ctrl.Top
                                    Me.triangle29_3.Left = ctrl.Left + 30

                                    ' Enabled = 0 is the same mark used above to recognise
                                    ' anchors, so from here on this piece counts as placed.
                                    Me.triangle29_3.Enabled = 0

                                    trg1 = 1


                                Else

                                    ' A close anchor with the wrong colour rejects the drop
                                    ' outright: the piece moves to triangle29_2's position, and no
                                    ' result window or counter update happens.
                                    Me.triangle29_3.Top = Me.triangle29_2.Top
                                    Me.triangle29_3.Left = Me.triangle29_2.Left
                                    Exit Sub

                                End If

                            End If


                        End If

                    End If

                Next


            Next


        Next


        ' Once snapped, look for a fixed piece exactly 30 px to the right at the same Top; its g
        ' side then touches this piece's d side.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = 0 Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works only because the piece was snapped to a
                                ' whole offset of its anchor; a neighbour that is one pixel off is
                                ' not seen as touching.
                                If Me.triangle29_3.Left + 30 = ctrl2.Left And Me.triangle29_3.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's operand in the second
                                        ' row.
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else

                                        ' A touching neighbour of the wrong colour undoes the
                                        ' whole placement, and Enabled = 1 removes this piece's
                                        ' placed mark.
                                        Me.triangle29_3.Top = Me.triangle29_2.Top
                                        Me.triangle29_3.Left = Me.triangle29_2.Left
                                        Me.triangle29_3.Enabled = 1
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If


                    Next

                Next


            Next

        End If


        ' Then look for the piece directly below: its top must be exactly 53 px lower at the same
        ' Left, and its h side must report 3 or 4.
        If trg1 = 1 Then


            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = 0 Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If Me.triangle29_3.Top + 53 = ctrl3.Top And Me.triangle29_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row in every attempt, because
                                        ' the lower-neighbour test is the same in all of them.
                                        chiffre4h = chiffreh

                                        trh1 = 1


                                    Else

                                        Me.triangle29_3.Top = Me.triangle29_2.Top
                                        Me.triangle29_3.Left = Me.triangle29_2.Left
                                        Me.triangle29_3.Enabled = 1
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If


                    Next

                Next


            Next

        End If


        ' Overlap check: suffixes 1, 3 and 5 are tried here. A fixed one sitting at exactly this
        ' piece's position, other than the piece itself, cancels the drop even after the flags
        ' above were set, so no window opens.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = 0 Then

                            If Me.triangle29_3.Top = ctrl4.Top And Me.triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then

                                Me.triangle29_3.Enabled = 1

                                Me.triangle29_3.Top = Me.triangle29_2.Top
                                Me.triangle29_3.Left = Me.triangle29_2.Left

                                Me.triangle29_3.Enabled = 1

                                Exit Sub


                            End If

                        End If

                    End If

                Next

            Next

        Next



        ' Successful first attempt: a fresh calculseul window is created and shown on each
        ' accepted drop, and its rows are filled in after it is visible.
        If trg1 = 1 Then


            Dim resultat As New calculseul()
            resultat.Show()


            ' Timer2 is started and valide is set to "1" on every accepted drop; neither is reset
            ' in this handler.
            Me.Timer2.Enabled = 1


            Me.valide.Text = "1"


            ' operation chooses the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":"; any other
            ' value leaves the row's operands and sign unset.
            If operation = 1 Then

                ' Addition keeps the anchor's number first, for example 5 + 3 with chiffre2d = 5.
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g

                resultat.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the larger value first: chiffre2d = 5 against 3 reads 5 - 3,
                ' while chiffre2d = 2 reads 3 - 2. Equal values fall to the Else branch, which
                ' gives the same text.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else

                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d

                End If

                resultat.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Int(2 * Rnd() + 1) is 1 or 2 because Rnd is in [0, 1); for example Rnd 0.7 gives
                ' Int(2.4) = 2, which puts this piece's number first, so the factor order varies
                ' between drops.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)

                If mul = 1 Then

                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g

                Else

                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d

                End If

                resultat.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction, so 8 and 3 read 8 : 3.
                If chiffre2d > chiffre1g Then

                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g

                Else

                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d

                End If

                resultat.signe1.Text = ":"

            End If


            ' Row 2 pairs the right neighbour's g number with this piece's d number, 7, using the
            ' same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d

                    resultat.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d

                    Else

                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g

                    End If

                    resultat.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then

                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d

                    Else

                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g

                    End If

                    resultat.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d

                    Else

                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g

                    End If

                    resultat.signe2.Text = ":"

                End If

            End If


            ' Row 3 pairs the lower neighbour's h number with this piece's b number, 3.
            If trh1 = 1 Then

                If operation = 1 Then

                    resultat.chiffre5.Text = chiffre4h
                    resultat.chiffre6.Text = chiffre1b

                    resultat.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b

                    Else

                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h

                    End If

                    resultat.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then

                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b

                    Else

                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h

                    End If

                    resultat.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b

                    Else

                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h

                    End If

                    resultat.signe3.Text = ":"

                End If

            End If


            ' A row with no matching neighbour is filled with "/" and its answer box is disabled.
            If trd1 = 0 Then

                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False

            End If

            ' total is disabled only when both extra rows are empty, so a single-row result has no
            ' total to enter.
            If trd1 = 0 And trh1 = 0 Then

                resultat.total.Text = "/"
                resultat.total.Enabled = False

            End If


            ' With chiffremultiple = 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x"; labels of rows marked "/" are left alone.
            If chiffremultiple = 1 Then

                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then

                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"

                End If

            End If


        End If


        ' Second attempt, run only when no anchor was found on the left: look for an anchor on the
        ' right, so that this piece lands 30 px to its left and the anchor's g side meets this
        ' piece's d side.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' The window is centred on the anchor's Left - 30; for example an
                                ' anchor at Left 200 accepts drops from Left 160 to 180, within 10
                                ' px of its Top.
                                If Me.triangle29_3.Top - ctrl.Top <= 10 And Me.triangle29_3.Top - ctrl.Top >= -10 And Me.triangle29_3.Left - (ctrl.Left - 30) <= 10 And Me.triangle29_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number from chiffreg becomes row 1's
                                        ' operand for this attempt.
                                        chiffre2g = chiffreg
                                        Me.triangle29_3.Top = ctrl.Top
                                        Me.triangle29_3.Left = ctrl.Left - 30
                                        Me.triangle29_3.Enabled = 0

                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        Me.triangle29_3.Top = Me.triangle29_2.Top
                                        Me.triangle29_3.Left = Me.triangle29_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' The far side is now on the left: a fixed piece at exactly Left - 30 and the same Top
            ' must show 1 or 4 on its d side.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If Me.triangle29_3.Left - 30 = ctrl2.Left And Me.triangle29_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is the left neighbour's operand in row 2
                                            ' of this attempt.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            Me.triangle29_3.Top = Me.triangle29_2.Top
                                            Me.triangle29_3.Left = Me.triangle29_2.Left
                                            Me.triangle29_3.Enabled = 1
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If


            ' The lower-neighbour test matches the first attempt and writes the same chiffre4h
            ' field.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If Me.triangle29_3.Top + 53 = ctrl3.Top And Me.triangle29_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1


                                        Else

                                            Me.triangle29_3.Top = Me.triangle29_2.Top
                                            Me.triangle29_3.Left = Me.triangle29_2.Left
                                            Me.triangle29_3.Enabled = 1
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If

            ' Same overlap rule as before: a fixed odd-suffix piece at exactly this spot cancels
            ' the drop before any window opens.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then

                                If Me.triangle29_3.Top = ctrl4.Top And Me.triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then


                                    Me.triangle29_3.Enabled = 1

                                    Me.triangle29_3.Top = Me.triangle29_2.Top
                                    Me.triangle29_3.Left = Me.triangle29_2.Left

                                    Me.triangle29_3.Enabled = 1

                                    Exit Sub

                                End If

                            End If

                        End If


                    Next


                Next

            Next


            ' Same window layout as the first attempt, with sides mirrored. Row 1 pairs the
            ' anchor's g number with this piece's d number, 7, and row 2 pairs the left
            ' neighbour's d number with this piece's g number, 3.
            If trg2 = 1 Then

                Dim resultat As New calculseul()
                resultat.Show()


                Me.Timer2.Enabled = 1


                Me.valide.Text = "1"


                If operation = 1 Then

                    resultat.chiffre1.Text = chiffre2g
                    resultat.chiffre2.Text = chiffre1d


                    resultat.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For example chiffre2g = 4 against 7 goes to the Else branch and reads 7 - 4.
                    If chiffre2g > chiffre1d Then

                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else

                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g

                    End If


                    resultat.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    ' As in the first attempt, this gives 1 or 2; a result of 1 puts the anchor's
                    ' number first.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then

                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d

                    Else

                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g

                    End If


                    resultat.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d

                    Else

                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g

                    End If


                    resultat.signe1.Text = ":"

                End If


                ' Row 2 exists only when the left-neighbour test matched.
                If trd2 = 1 Then

                    If operation = 1 Then

                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g

                        resultat.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g

                        Else

                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d

                        End If

                        resultat.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then

                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g

                        Else

                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d

                        End If

                        resultat.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g

                        Else

                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d

                        End If

                        resultat.signe2.Text = ":"

                    End If

                End If


                If trh2 = 1 Then

                    If operation = 1 Then

                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b

                        resultat.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b

                        Else

                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h

                        End If

                        resultat.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then

                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b

                        Else

                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h

                        End If


                        resultat.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b

                        Else

                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h

                        End If

                        resultat.signe3.Text = ":"

                    End If

                End If


                ' Rows without a matched neighbour show "/", and their answer boxes are disabled,
                ' exactly as in the first attempt.
                If trd2 = 0 Then

                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    resultat.total.Text = "/"
                    resultat.total.Enabled = False

                End If

                ' Prefixes follow the same rule as before and apply only to rows that were filled.
                If chiffremultiple = 1 Then

                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then

                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If


        End If


        ' Third attempt, run only when neither side anchor matched: look for an anchor below, so
        ' this piece sits 53 px above it and the anchor's h side meets this piece's b side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The test amounts to Top + 53 being within 10 px of the anchor's
                                ' Top, with Left also within 10 px; for example an anchor at Top
                                ' 300 accepts drops from Top 237 to 257.
                                If Me.triangle29_3.Top - ctrl.Top + 53 <= 10 And Me.triangle29_3.Top - ctrl.Top + 53 >= -10 And Me.triangle29_3.Left - ctrl.Left <= 10 And Me.triangle29_3.Left - ctrl.Left >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snap to exactly 53 px above the anchor so the
                                        ' exact-equality neighbour checks below can line up.
                                        Me.triangle29_3.Top = ctrl.Top - 53
                                        Me.triangle29_3.Left = ctrl.Left

                                        Me.triangle29_3.Enabled = 0

                                        trg3 = 1

                                    Else

                                        Me.triangle29_3.Top = Me.triangle29_2.Top
                                        Me.triangle29_3.Left = Me.triangle29_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' After the vertical snap, a fixed piece at exactly Left - 30 on the same row must
            ' show 1 or 4 on its d side; a match fills chiffre3d and sets trd3.
            If trg3 = 1 Then


                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If Me.triangle29_3.Left - 30 = ctrl2.Left And Me.triangle29_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            Me.triangle29_3.Top = Me.triangle29_2.Top
                                            Me.triangle29_3.Left = Me.triangle29_2.Left
                                            Me.triangle29_3.Enabled = 1
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next

                Next


            End If


            ' A fixed piece at exactly Left + 30 on the same row must show 2 or 4 on its g side; a
            ' match also sets trd3, and a mismatch rejects the whole drop.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If Me.triangle29_3.Left + 30 = ctrl3.Left And Me.triangle29_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            Me.triangle29_3.Top = Me.triangle29_2.Top
                                            Me.triangle29_3.Left = Me.triangle29_2.Left
                                            Me.triangle29_3.Enabled = 1
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If


            ' The overlap check runs once more; this pass alone decides whether the window below
            ' opens for this attempt.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then


                                If Me.triangle29_3.Top = ctrl4.Top And Me.triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then

                                    Me.triangle29_3.Enabled = 1

                                    Me.triangle29_3.Top = Me.triangle29_2.Top
                                    Me.triangle29_3.Left = Me.triangle29_2.Left

                                    Me.triangle29_3.Enabled = 1

                                    Exit Sub

                                End If


                            End If

                        End If

                    Next

                Next

            Next


            ' Row 1 pairs the anchor's h number with this piece's b number, 3; row 2, when trd3 is
            ' set, pairs chiffre3d with this piece's g number, 3.
            If trg3 = 1 Then

                Dim resultat As New calculseul()
                resultat.Show()

                Me.Timer2.Enabled = 1

                Me.valide.Text = "1"


                If operation = 1 Then

                    resultat.chiffre1.Text = chiffre2h
                    resultat.chiffre2.Text = chiffre1b


                    resultat.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' For example chiffre2h = 1 against 3 goes to the Else branch and reads 3 - 1.
                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else

                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h

                    End If

                    resultat.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    ' This gives 1 or 2 in the same way; a result of 2 puts this piece's b number
                    ' first.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then

                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b

                    Else

                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h

                    End If


                    resultat.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2h > chiffre1b Then

                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b

                    Else

                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h

                    End If


                    resultat.signe1.Text = ":"

                End If


                ' The second row uses chiffre3d only, whichever side neighbour set trd3.
                If trd3 = 1 Then

                    If operation = 1 Then

                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g


                        resultat.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g


                        Else

                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If


                        resultat.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then

                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g

                        Else

                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d

                        End If

                        resultat.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g

                        Else

                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d

                        End If

                        resultat.signe2.Text = ":"

                    End If

                End If


                If trh3 = 1 Then

                    If operation = 1 Then

                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b

                        resultat.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then


                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b


                        Else

                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h

                        End If

                        resultat.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then

                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b

                        Else

                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h

                        End If

                        resultat.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then


                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b


                        Else

                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h

                        End If

                        resultat.signe3.Text = ":"

                    End If

                End If


                ' Empty rows are blanked with "/" and their answer boxes are disabled, as in the
                ' other attempts.
                If trd3 = 0 Then

                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    resultat.total.Text = "/"
                    resultat.total.Enabled = False

                End If


                ' The operand prefixes follow the same rule as in the other attempts.
                If chiffremultiple = 1 Then

                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If


        ' An accepted drop adds one to compteurtriangle however many sides matched, and compteur
        ' shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No anchor was found in any attempt, so the piece returns to triangle29_2's position;
        ' Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            Me.triangle29_3.Top = Me.triangle29_2.Top
            Me.triangle29_3.Left = Me.triangle29_2.Left

        End If

    End Sub


End Class
