' Handles the release of the triangle18_6 puzzle piece on the board. It tries to snap the piece
' against an already placed triangle in Panel1 in three ways, in order: its left side against a
' neighbour's right edge, its right side against a neighbour's left edge, then beneath a
' neighbour. After a snap it looks for more touching neighbours and rejects the drop if an edge
' colour does not match or the spot is taken. Otherwise it opens a calculseul form with one
' arithmetic pair for each touching edge. The trg, trd and trh flags of each attempt record which
' edges were joined; they steer both the search order and which form rows are filled. A rejected
' or unsnapped drop moves the piece back to triangle18_1's position, and an accepted one
' increments the shared compteurtriangle counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece, and settles every outcome here. The
    ''' piece either ends up disabled at a snapped position, goes back to triangle18_1's position,
    ''' or is swapped for triangle18_1 on a right click. The helpers couleur_triangle and chiffrage
    ''' work through shared fields: couleur1 or chiffre must be set to a name first, and the answer
    ''' comes back in couleur or in chiffreg, chiffred or chiffreb.
    ''' </summary>
    Private Sub triangle18_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_6.MouseUpEvent
        ' The right button shows the triangle18_1 variant in place of this one. The rest of the
        ' handler does not run.
        If e.button = 2 Then
            ' The swap only changes visibility and z-order. No position is copied, so triangle18_1
            ' appears wherever it already was.
            triangle18_6.Visible = False
            triangle18_1.Visible = True
            triangle18_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A middle-button release leaves it as it was but
        ' still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine join flags are cleared on every release because they are shared fields a
        ' previous drop may have left set. Later branches test them to decide which attempts run
        ' and which rows of the form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Numbers this piece carries on its g, d and h sides. Each is paired with the number read
        ' from the touching neighbour edge: g with a neighbour's d, d with a neighbour's g, h with
        ' a neighbour's b.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1h = 9



        ' First attempt: this piece's left side against the right (d) edge of a placed triangle.
        ' Names run from triangle1_1 to triangle61_5 with odd suffixes only. Each name is matched
        ' by scanning every control in Panel1, so each lookup walks the whole panel.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A control counts as placed when it is disabled. The height test accepts
                        ' a drop only when the piece's top is more than one triangle1_1 height
                        ' above socle1's top, so releases at or below that line never attach.
                        If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_3 gives coul7_3d. couleur_triangle turns that name into
                            ' the colour code it leaves in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()

                            ' The drop must lie within 10 pixels on both axes of the slot just
                            ' right of the neighbour, at its Left + 30 and the same Top. Example:
                            ' a neighbour at Left 200, Top 100 and a drop at Left 235, Top 95 give
                            ' differences 5 and -5, so the drop qualifies.
                            If triangle18_6.Top - ctrl.Top <= 10 And triangle18_6.Top - ctrl.Top >= -10 And triangle18_6.Left - (ctrl.Left + 30) <= 10 And triangle18_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d edge accepts colour codes 2 and 4. Any other code at a
                                ' qualifying position rejects the drop outright: the piece goes
                                ' back and neither of the other two attempts is tried.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the name in chiffre into the number returned
                                    ' in chiffred. It is kept as chiffre2d for the first row of
                                    ' the form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap matters, because the neighbour searches below
                                    ' compare positions with strict equality. A drop left a few
                                    ' pixels off would find no further neighbours. In the example
                                    ' the piece moves to Left 230, Top 100.
                                    triangle18_6.Top = ctrl.Top
                                    triangle18_6.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, the same test this
                                    ' handler applies to other controls when it looks for
                                    ' neighbours.
                                    triangle18_6.Enabled = False

                                    trg1 = 1
                                Else
                                    ' On a rejected colour the piece is sent to triangle18_1's
                                    ' position and the handler ends, so no form opens and the
                                    ' counter is left unchanged.
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    Exit Sub

                                End If
                            End If

                        End If


                    End If
                Next
            Next
        Next


        ' With the left side joined, look for a placed triangle whose left (g) edge sits exactly
        ' one slot to the right, at Left + 30 and the same Top. In the example that is Left 260,
        ' Top 100.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                If triangle18_6.Left + 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then
                                    ' A g edge accepts colour codes 1 and 4. A mismatch undoes the
                                    ' whole drop and re-enables the piece, because the first
                                    ' search had already disabled it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g pairs with this piece's chiffre1d on the
                                        ' second row of the form.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        triangle18_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If


        ' Still with the left side joined, look for a placed triangle exactly 53 pixels above at
        ' the same Left, reading its b edge. In the example that is Left 230, Top 47.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                If triangle18_6.Top - 53 = ctrl3.Top And triangle18_6.Left = ctrl3.Left Then
                                    ' A b edge accepts colour codes 3 and 4. Any other code undoes
                                    ' the drop the same way as the right-hand check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b pairs with chiffre1h on the third row of the
                                        ' form.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        triangle18_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If


        ' Occupancy check against placed triangles with even suffixes 2, 4 and 6. If one already
        ' sits at exactly this position, the piece is sent back, re-enabled and the handler ends.
        ' The piece's own name is excluded because it is disabled after a snap and would otherwise
        ' match itself. This check runs whether or not the piece snapped.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then

                                triangle18_6.Enabled = True
                                triangle18_6.Top = triangle18_1.Top
                                triangle18_6.Left = triangle18_1.Left
                                triangle18_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Opens one calculseul form for the accepted drop. Show does not block, so the handler
        ' fills the form's labels after it appears. The rows are chiffre1/chiffre2/signe1 for the
        ' snapped edge, chiffre3/chiffre4/signe2 for the side neighbour and
        ' chiffre5/chiffre6/signe3 for the neighbour above.
        If trg1 = 1 Then
            Dim calculdroit As calculseul = New calculseul()
            calculdroit.Show()

            ' operation picks the sign. 1 is addition in fixed order, 2 is subtraction with the
            ' larger number first, 3 is multiplication in random order, 4 is division with the
            ' larger number first. Example: chiffre2d 5 with chiffre1g 3 under operation 2 shows 5
            ' - 3, while 2 with 3 shows 3 - 2.
            If operation = 1 Then
                calculdroit.chiffre1.Text = chiffre2d
                calculdroit.chiffre2.Text = chiffre1g
                calculdroit.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' With equal numbers the else branch runs and puts this piece's number first,
                ' which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g

                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d

                End If

                calculdroit.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) yields only 1 or 2
                ' because Rnd lies in [0, 1): Rnd 0.7 gives Int(2.4) = 2, so this piece's number
                ' goes first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g

                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If

                calculdroit.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its pair with the same comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If

                calculdroit.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's g number with this piece's d number under the same operation rules.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculdroit.chiffre3.Text = chiffre3g
                    calculdroit.chiffre4.Text = chiffre1d
                    calculdroit.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d

                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g

                    End If


                    calculdroit.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so two rows of one multiplication form
                    ' can be ordered differently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If
                    calculdroit.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If
                    calculdroit.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when a neighbour above was found, pairing its b number
            ' with this piece's h number.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculdroit.chiffre5.Text = chiffre4b
                    calculdroit.chiffre6.Text = chiffre1h
                    calculdroit.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If


                    calculdroit.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If
                    calculdroit.signe3.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If

                    calculdroit.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour is filled with "/" and its result box disabled, so nothing
            ' can be entered there.
            If trd1 = 0 Then
                calculdroit.chiffre3.Text = "/"
                calculdroit.chiffre4.Text = "/"

                calculdroit.resultat2.Text = "/"
                calculdroit.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculdroit.chiffre5.Text = "/"
                calculdroit.chiffre6.Text = "/"
                calculdroit.resultat3.Text = "/"
                calculdroit.resultat3.Enabled = False
            End If

            ' With neither extra row in use the total box is disabled too, leaving only the first
            ' row to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculdroit.total.Text = "/"
                calculdroit.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each active row gets nombrechiffre followed by " x" in
            ' its m labels. m1 and m2 are set unconditionally because the first row always exists
            ' at this point.
            If chiffremultiple = 1 Then

                calculdroit.m1.Text = nombrechiffre & " x"
                calculdroit.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculdroit.m3.Text = nombrechiffre & " x"
                    calculdroit.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculdroit.m5.Text = nombrechiffre & " x"
                    calculdroit.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second attempt, tried only when the left-side attach did not happen: this piece's right
        ' side against the left (g) edge of a placed triangle, so the target slot is the
        ' neighbour's Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Same 10-pixel window as before, mirrored. A neighbour at Left
                                ' 200, Top 100 accepts drops near Left 170, Top 100 and snaps the
                                ' piece there.
                                If triangle18_6.Top - ctrl.Top <= 10 And triangle18_6.Top - ctrl.Top >= -10 And triangle18_6.Left - (ctrl.Left - 30) <= 10 And triangle18_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' A g edge must be colour 1 or 4. Otherwise the drop is
                                    ' rejected and no further attempt runs.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg

                                        triangle18_6.Top = ctrl.Top
                                        triangle18_6.Left = ctrl.Left - 30

                                        triangle18_6.Enabled = False

                                        trg2 = 1
                                        ' gauche records that the piece joined on its right side.
                                        ' This handler sets it but never clears it.
                                        gauche = 1
                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If


                        End If
                    Next
                Next
            Next

            ' Look for a placed triangle whose d edge sits exactly one slot to the left, at Left -
            ' 30 and the same Top. In the example that is Left 140, Top 100.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle18_6.Left - 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then
                                        ' A d edge must be colour 2 or 4. A mismatch undoes the
                                        ' drop and re-enables the piece.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' The neighbour above follows the first attempt's rule: exactly 53 pixels higher at
            ' the same Left, b edge, colour 3 or 4. Both attempts write chiffre4b, but only one of
            ' them runs per release.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle18_6.Top - 53 = ctrl3.Top And triangle18_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' Occupancy check repeated for this attempt, since the piece may now sit at a newly
            ' snapped position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then

                                    triangle18_6.Enabled = True
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the right-side attachment. The first row pairs the neighbour's g number
            ' with chiffre1d, the second row the left neighbour's d number with chiffre1g, and the
            ' third row chiffre4b with chiffre1h. All use the same operation rules as the first
            ' form.
            If trg2 = 1 Then

                ' A separate form per attempt, yet at most one is built per release. Each later
                ' attempt requires the earlier trg flags to be 0, and a form is built only when
                ' its own flag is 1.
                Dim calculgauche As calculseul = New calculseul()
                calculgauche.Show()

                If operation = 1 Then
                    calculgauche.chiffre1.Text = chiffre2g
                    calculgauche.chiffre2.Text = chiffre1d
                    calculgauche.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d

                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g

                    End If

                    calculgauche.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre3.Text = chiffre3d
                        calculgauche.chiffre4.Text = chiffre1g
                        calculgauche.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If

                        calculgauche.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g

                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                        calculgauche.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = ":"
                    End If
                End If


                ' Unused rows are blanked and locked exactly as in the first form.
                If trd2 = 0 Then
                    calculgauche.chiffre3.Text = "/"
                    calculgauche.chiffre4.Text = "/"

                    calculgauche.resultat2.Text = "/"
                    calculgauche.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculgauche.chiffre5.Text = "/"
                    calculgauche.chiffre6.Text = "/"
                    calculgauche.resultat3.Text = "/"
                    calculgauche.resultat3.Enabled = False
                End If

                ' Only the first row is answerable when neither neighbour was found, so the total
                ' box is locked.
                If trd2 = 0 And trh2 = 0 Then
                    calculgauche.total.Text = "/"
                    calculgauche.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculgauche.m1.Text = nombrechiffre & " x"
                    calculgauche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculgauche.m3.Text = nombrechiffre & " x"
                        calculgauche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculgauche.m5.Text = nombrechiffre & " x"
                        calculgauche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, only when neither side attachment happened. The piece is placed under a
        ' triangle, its top 53 pixels below the neighbour's top at the same Left, and the
        ' neighbour's b edge is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' The vertical test subtracts the 53-pixel offset before applying
                                ' the 10-pixel window. Example: a neighbour at Top 100, Left 200
                                ' and a drop at Top 160, Left 195 give 160 - 100 - 53 = 7 and -5,
                                ' so the piece snaps to Top 153, Left 200.
                                If triangle18_6.Top - ctrl.Top - 53 <= 10 And triangle18_6.Top - ctrl.Top - 53 >= -10 And triangle18_6.Left - ctrl.Left <= 10 And triangle18_6.Left - ctrl.Left >= -10 Then

                                    ' A b edge must be colour 3 or 4. Otherwise the drop is
                                    ' rejected and the piece goes back.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle18_6.Top = ctrl.Top + 53
                                        triangle18_6.Left = ctrl.Left
                                        triangle18_6.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If


                        End If

                    Next

                Next
            Next

            ' From the position below, look for a placed triangle whose d edge is exactly one slot
            ' to the left, at Left - 30 and the same Top. In the example that is Left 170, Top
            ' 153.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle18_6.Left - 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' Then look for a placed triangle whose g edge is exactly one slot to the right, at
            ' Left + 30. In the example that is Left 230, Top 153. This attempt checks for no
            ' neighbour above, since the snapped edge already is the upper one.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle18_6.Left + 30 = ctrl3.Left And triangle18_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' chiffre4g pairs with this piece's chiffre1d on the
                                            ' third row.
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If


            ' Occupancy check for the position this attempt reached.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then

                                    triangle18_6.Enabled = True
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the attachment below. The first row pairs the upper neighbour's b number
            ' with chiffre1h, the second row the left neighbour's d number with chiffre1g, and the
            ' third row the right neighbour's g number with chiffre1d.
            If trg3 = 1 Then

                Dim calculhaut As calculseul = New calculseul()
                calculhaut.Show()

                If operation = 1 Then
                    calculhaut.chiffre1.Text = chiffre2b
                    calculhaut.chiffre2.Text = chiffre1h
                    calculhaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h

                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If

                    calculhaut.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre3.Text = chiffre3d
                        calculhaut.chiffre4.Text = chiffre1g
                        calculhaut.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If

                        calculhaut.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If

                        calculhaut.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calculhaut.chiffre5.Text = chiffre4g
                        calculhaut.chiffre6.Text = chiffre1d
                        calculhaut.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If

                        calculhaut.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = ":"

                    End If
                End If

                ' Missing side neighbours blank and lock their rows, as in the other two forms.
                If trd3 = 0 Then
                    calculhaut.chiffre3.Text = "/"
                    calculhaut.chiffre4.Text = "/"

                    calculhaut.resultat2.Text = "/"
                    calculhaut.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculhaut.chiffre5.Text = "/"
                    calculhaut.chiffre6.Text = "/"
                    calculhaut.resultat3.Text = "/"
                    calculhaut.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculhaut.total.Text = "/"
                    calculhaut.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calculhaut.m1.Text = nombrechiffre & " x"
                    calculhaut.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculhaut.m3.Text = nombrechiffre & " x"
                        calculhaut.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculhaut.m5.Text = nombrechiffre & " x"
                        calculhaut.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt matched, so the piece returns to triangle18_1's position. Enabled is not
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_6.Top = triangle18_1.Top
            triangle18_6.Left = triangle18_1.Left
        End If

        ' Counts the accepted drop and shows the running total in compteur. Every rejection ends
        ' the handler earlier through Exit Sub, so only drops that passed every colour and
        ' occupancy check get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
