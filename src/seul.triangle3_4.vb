' Handles the release of the piece triangle3_4 on Panel1. A right click swaps it for triangle3_5;
' any other release tries to attach it to an odd-indexed piece that is already placed. Three drops
' are tried in a fixed order: to the right of a placed piece, then to its left, then below it. The
' first drop that lands within ten pixels snaps the piece, disables it and checks the facing edges
' of its neighbours. couleur_triangle supplies the edge colour code and chiffrage the edge number.
' A colour mismatch or an occupied slot sends the piece back to triangle3_1's position and ends
' the handler; otherwise a new calculseul window is filled with one to three number pairs, and
' compteurtriangle counts the placement. The handler passes couleur1/couleur and chiffre/chiffre*
' to those helpers through shared state, so each input must be set before its call.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle3_4; button code 1 is the left button and 2 the
    ''' right, as in the usual Visual Basic mouse constants.
    ''' </summary>
    Private Sub triangle3_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_4.MouseUpEvent
        ' At most one of these windows is created per event: seul for the right-side snap, seul2
        ' for the left-side snap, seul3 for the snap below; trg1 and trg2 make the three branches
        ' mutually exclusive.
        Dim seul As calculseul
        Dim seul2 As calculseul
        Dim seul3 As calculseul
        ' The swap ends the handler. The placement checks below do not run on triangle3_4.
        If e.button = 2 Then triangle3_4.Visible = False : triangle3_5.Visible = True : triangle3_5.BringToFront() : Exit Sub
        ' Only a left release clears _mouseDown; any button code other than 1 or 2 still goes
        ' through the placement checks without clearing it.
        If e.button = 1 Then _mouseDown = False
        ' These flags are not declared in this handler, so they keep their values from the
        ' previous release; zeroing them here stops an earlier placement from making this drop
        ' look attached. trg marks an anchor found in each branch, trd and trh a second and third
        ' neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge numbers of triangle3_4 itself: 6 for its g side, 7 for its d
        ' side and 1 for its h side. Each is paired below with the facing edge number of a
        ' neighbour.
        chiffre1g = 6
        chiffre1d = 7
        chiffre1h = 1

        ' Builds every odd-indexed name from triangle1_1 to triangle61_5 (61 × 3 = 183 names) and
        ' scans all of Panel1's controls for each one. triangle3_4 is never visited here because
        ' its index 4 is even.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, the same state this
                        ' handler gives triangle3_4 when it snaps. The drop also has to be above
                        ' socle1's top minus one triangle height: with socle1 at Top 500 and a
                        ' height of 53, only a Top below 447 qualifies.
                        If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 yields couleur1 "coul12_3d". The length 12 only has to
                            ' cover the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test below reads couleur straight after this call, which is why
                            ' couleur1 must be set first.
                            Call couleur_triangle()

                            ' The drop counts when triangle3_4 lies within 10 pixels, either way,
                            ' of the slot 30 pixels right of ctrl at the same Top. Example: ctrl
                            ' at Top 100, Left 200 gives the slot (100, 230); a drop at Top 105,
                            ' Left 236 differs by 5 and 6 and snaps there.
                            If triangle3_4.Top - ctrl.Top <= 10 And triangle3_4.Top - ctrl.Top >= -10 And triangle3_4.Left - (ctrl.Left + 30) <= 10 And triangle3_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' On ctrl's d side, couleur 2 or 4 is accepted. Value 4 passes
                                ' every side check in this handler, next to 3 for g sides and 1
                                ' for b sides.
                                If couleur = 2 Or couleur = 4 Then
                                    ' This is the same string as couleur1. chiffrage receives it,
                                    ' and the number is then read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' checks that follow use exact equality, not the 10-pixel
                                    ' window. The loop also keeps running after the snap, so later
                                    ' controls are tested against the new position.
                                    triangle3_4.Top = ctrl.Top
                                    triangle3_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle3_4 as placed, the state this
                                    ' handler looks for in other pieces.
                                    triangle3_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A piece in range with the wrong colour sends triangle3_4
                                    ' back to triangle3_1's position and ends the event, so no
                                    ' window opens and the counter is untouched.
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' verif triangle droit
        If trg1 = 1 Then
            ' Runs only after the right-side snap. It looks for a placed odd piece exactly 30
            ' pixels further right at the same Top and reads its g side. With no match trd1 stays
            ' 0, which later blanks the second line of the window.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, the neighbour checks do not test the
                            ' height limit against socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Exact equality works only because the snap copied ctrl's Top and
                                ' set Left to ctrl.Left + 30.
                                If triangle3_4.Left + 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        ' Unlike the rejection in the anchor search, this one also
                                        ' re-enables triangle3_4, since the snap had disabled it.
                                        triangle3_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed odd piece 53 pixels higher at the same Left and reads its b side. A
        ' match sets trh1, which fills the third line of the window.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                ' 53 is the vertical step between rows in this handler; the
                                ' drop-below branch likewise snaps to ctrl.Top + 53.
                                If triangle3_4.Top - 53 = ctrl3.Top And triangle3_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b is written both here and by the left-side
                                        ' branch; only one of the two runs per event.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        triangle3_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        'réinitialise
        For h = 1 To 61 Step 1
            ' A second pass covers the even-indexed names (indexes 2, 4 and 6), which include
            ' triangle3_4. The name test in the position check stops it from matching itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' If another placed even piece already sits on the exact snapped spot,
                            ' the slot is taken. triangle3_4 is re-enabled, sent back, and the
                            ' event ends before any window opens.
                            If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                triangle3_4.Enabled = True
                                triangle3_4.Top = triangle3_1.Top
                                triangle3_4.Left = triangle3_1.Left
                                triangle3_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Reached with trg1 = 1 only after every rejection has been passed; a fresh calculseul is
        ' created for this placement.
        If trg1 = 1 Then
            seul = New calculseul
            seul.Show()
            ' Timer2 and valide are set the same way in each of the three branches whenever a
            ' window opens.
            Timer2.Enabled = True
            valide.Text = 1


            ' operation picks the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves this line's numbers and sign unset here. The first line pairs the anchor's d
            ' number with triangle3_4's own 6.
            If operation = 1 Then
                seul.chiffre1.Text = chiffre2d
                seul.chiffre2.Text = chiffre1g
                seul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the larger value goes first. If chiffre2d is 9 against 6, the window
                ' shows 9 then 6; if it is 4, it shows 6 then 4. On a tie the Else branch runs,
                ' which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Int((2 * Rnd()) + 1) yields 1 or 2. Rnd lies in [0, 1), so the sum lies in [1,
                ' 3), and Int truncates it. Randomize reseeds the generator first. Either order
                ' gives the same product.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' ":" uses the same larger-first rule as "-".
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = ":"
            End If

            ' The second line pairs the right neighbour's g number with triangle3_4's own d number
            ' 7, using the same ordering rules as the first line.
            If trd1 = 1 Then

                If operation = 1 Then
                    seul.chiffre3.Text = chiffre3g
                    seul.chiffre4.Text = chiffre1d
                    seul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' mul is drawn again for each line, so the three lines of one window can be
                    ' ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = ":"
                End If
            End If

            ' The third line pairs the upper neighbour's b number with triangle3_4's own h number
            ' 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    seul.chiffre5.Text = chiffre4b
                    seul.chiffre6.Text = chiffre1h
                    seul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = ":"
                End If
            End If


            ' A missing neighbour line is filled with "/" and its result box is disabled, so only
            ' the lines that exist can be answered.
            If trd1 = 0 Then
                seul.chiffre3.Text = "/"
                seul.chiffre4.Text = "/"
                seul.resultat2.Text = "/"
                seul.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                seul.chiffre5.Text = "/"
                seul.chiffre6.Text = "/"
                seul.resultat3.Text = "/"
                seul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when neither extra line exists, which leaves a single
            ' calculation.
            If trd1 = 0 And trh1 = 0 Then
                seul.total.Text = "/"
                seul.total.Enabled = False
            End If

            ' With chiffremultiple equal to 1, each line that exists gets nombrechiffre followed
            ' by " x" in its two m labels. The first pair is always set, the other pairs only with
            ' their line.
            If chiffremultiple = 1 Then
                seul.m1.Text = nombrechiffre & " x"
                seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    seul.m3.Text = nombrechiffre & " x"
                    seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seul.m5.Text = nombrechiffre & " x"
                    seul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' The left-side attempt runs only when the right-side attempt found no anchor. It mirrors
        ' the first branch: the slot is 30 pixels left of ctrl, ctrl's g side must be 3 or 4, and
        ' neighbours are read to the left (d side) and above (b side).
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' The same ±10 window, now centred on ctrl.Left - 30. With ctrl at
                                ' Left 200 the slot is 170, so a drop at Left 162 (difference -8)
                                ' snaps.
                                If triangle3_4.Top - ctrl.Top <= 10 And triangle3_4.Top - ctrl.Top >= -10 And triangle3_4.Left - (ctrl.Left - 30) <= 10 And triangle3_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_4.Top = ctrl.Top
                                        triangle3_4.Left = ctrl.Left - 30
                                        triangle3_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, among the three.
                                        gauche = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The left neighbour must sit exactly 30 pixels further left; its d side number goes
            ' to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' Exact equality relies on the snap having set Left to
                                    ' ctrl.Left - 30.
                                    If triangle3_4.Left - 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This above-neighbour check is identical to the first branch's and writes the same
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle3_4.Top - 53 = ctrl3.Top And triangle3_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'réinitialise
            For h = 1 To 61 Step 1
                ' The same occupied-slot check as in the first branch. It runs even when trg2
                ' stayed 0; then nothing snapped, and a match needs triangle3_4 to already share a
                ' placed piece's exact position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                    triangle3_4.Enabled = True
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    triangle3_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the left-snap window, the first line pairs the anchor's g number with
            ' triangle3_4's own 7, the second the left neighbour's d number with 6, the third the
            ' upper neighbour's b number with 1.
            If trg2 = 1 Then
                seul2 = New calculseul
                seul2.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    seul2.chiffre1.Text = chiffre2g
                    seul2.chiffre2.Text = chiffre1d
                    seul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: with chiffre2g 3 against 7, the test 3 > 7 fails, so the window
                    ' shows 7 then 3.
                    If chiffre2g > chiffre1d Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d
                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g
                    End If
                    seul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d
                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g
                    End If
                    seul2.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d
                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g
                    End If
                    seul2.signe1.Text = ":"
                End If

                ' The left neighbour's line uses chiffre1g (6), the mirror of the first branch,
                ' which used chiffre1d for its right neighbour.
                If trd2 = 1 Then

                    If operation = 1 Then
                        seul2.chiffre3.Text = chiffre3d
                        seul2.chiffre4.Text = chiffre1g
                        seul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        seul2.chiffre5.Text = chiffre4b
                        seul2.chiffre6.Text = chiffre1h
                        seul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h
                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If
                        seul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h
                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If
                        seul2.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h
                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If
                        seul2.signe3.Text = ":"
                    End If
                End If

                ' The blanking rules are the same as for the first window, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    seul2.chiffre3.Text = "/"
                    seul2.chiffre4.Text = "/"
                    seul2.resultat2.Text = "/"
                    seul2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    seul2.chiffre5.Text = "/"
                    seul2.chiffre6.Text = "/"
                    seul2.resultat3.Text = "/"
                    seul2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    seul2.total.Text = "/"
                    seul2.total.Enabled = False
                End If


                ' The m labels of seul2 follow the same rule as those of seul.
                If chiffremultiple = 1 Then
                    seul2.m1.Text = nombrechiffre & " x"
                    seul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        seul2.m3.Text = nombrechiffre & " x"
                        seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seul2.m5.Text = nombrechiffre & " x"
                        seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' The below attempt runs only when neither side attempt anchored. The slot is 53 pixels
        ' below ctrl at the same Left, and ctrl's b side must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' Example: ctrl at Top 100 gives the slot Top 153. A drop at Top
                                ' 160 gives 160 - 100 - 53 = 7, inside the window, and snaps to
                                ' 153.
                                If triangle3_4.Top - ctrl.Top - 53 <= 10 And triangle3_4.Top - ctrl.Top - 53 >= -10 And triangle3_4.Left - (ctrl.Left) <= 10 And triangle3_4.Left - (ctrl.Left) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle3_4.Top = ctrl.Top + 53
                                        triangle3_4.Left = ctrl.Left
                                        triangle3_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' In this branch the left neighbour (30 pixels left) gives its d number and the right
            ' neighbour (30 pixels right) gives its g number. There is no upper check here,
            ' because the anchor itself is the piece above.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle3_4.Left - 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour sets trh3 and chiffre4g, so seul3's third line holds a side pair
            ' rather than a vertical one.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle3_4.Left + 30 = ctrl3.Left And triangle3_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'réinitialise
            For h = 1 To 61 Step 1
                ' The occupied-slot check is the same as in the other branches, including the
                ' exclusion of triangle3_4 by name.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                    triangle3_4.Enabled = True
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    triangle3_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first line pairs the anchor's b number with triangle3_4's own 1, the second the
            ' left neighbour's d number with 6, the third the right neighbour's g number with 7.
            If trg3 = 1 Then
                seul3 = New calculseul
                seul3.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    seul3.chiffre1.Text = chiffre2b
                    seul3.chiffre2.Text = chiffre1h
                    seul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2b 5 against 1 passes the test, so the window shows 5 then
                    ' 1.
                    If chiffre2b > chiffre1h Then
                        seul3.chiffre1.Text = chiffre2b
                        seul3.chiffre2.Text = chiffre1h
                    Else
                        seul3.chiffre1.Text = chiffre1h
                        seul3.chiffre2.Text = chiffre2b
                    End If
                    seul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        seul3.chiffre1.Text = chiffre2b
                        seul3.chiffre2.Text = chiffre1h
                    Else
                        seul3.chiffre1.Text = chiffre1h
                        seul3.chiffre2.Text = chiffre2b
                    End If
                    seul3.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        seul3.chiffre1.Text = chiffre2b
                        seul3.chiffre2.Text = chiffre1h
                    Else
                        seul3.chiffre1.Text = chiffre1h
                        seul3.chiffre2.Text = chiffre2b
                    End If
                    seul3.signe1.Text = ":"
                End If


                If trd3 = 1 Then

                    If operation = 1 Then
                        seul3.chiffre3.Text = chiffre3d
                        seul3.chiffre4.Text = chiffre1g
                        seul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul3.chiffre3.Text = chiffre3d
                            seul3.chiffre4.Text = chiffre1g
                        Else
                            seul3.chiffre3.Text = chiffre1g
                            seul3.chiffre4.Text = chiffre3d
                        End If
                        seul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            seul3.chiffre3.Text = chiffre3d
                            seul3.chiffre4.Text = chiffre1g
                        Else
                            seul3.chiffre3.Text = chiffre1g
                            seul3.chiffre4.Text = chiffre3d
                        End If
                        seul3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul3.chiffre3.Text = chiffre3d
                            seul3.chiffre4.Text = chiffre1g
                        Else
                            seul3.chiffre3.Text = chiffre1g
                            seul3.chiffre4.Text = chiffre3d
                        End If
                        seul3.signe2.Text = ":"
                    End If
                End If


                ' The third line of seul3 uses chiffre1d (7), because its partner is the right
                ' neighbour, not a piece above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        seul3.chiffre5.Text = chiffre4g
                        seul3.chiffre6.Text = chiffre1d
                        seul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            seul3.chiffre5.Text = chiffre4g
                            seul3.chiffre6.Text = chiffre1d
                        Else
                            seul3.chiffre5.Text = chiffre1d
                            seul3.chiffre6.Text = chiffre4g
                        End If
                        seul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            seul3.chiffre5.Text = chiffre4g
                            seul3.chiffre6.Text = chiffre1d
                        Else
                            seul3.chiffre5.Text = chiffre1d
                            seul3.chiffre6.Text = chiffre4g
                        End If
                        seul3.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            seul3.chiffre5.Text = chiffre4g
                            seul3.chiffre6.Text = chiffre1d
                        Else
                            seul3.chiffre5.Text = chiffre1d
                            seul3.chiffre6.Text = chiffre4g
                        End If
                        seul3.signe3.Text = ":"
                    End If
                End If


                ' The blanking for seul3 follows the same rules, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    seul3.chiffre3.Text = "/"
                    seul3.chiffre4.Text = "/"
                    seul3.resultat2.Text = "/"
                    seul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    seul3.chiffre5.Text = "/"
                    seul3.chiffre6.Text = "/"
                    seul3.resultat3.Text = "/"
                    seul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    seul3.total.Text = "/"
                    seul3.total.Enabled = False
                End If

                ' The m labels of seul3 follow the same rule as those of the other windows.
                If chiffremultiple = 1 Then
                    seul3.m1.Text = nombrechiffre & " x"
                    seul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        seul3.m3.Text = nombrechiffre & " x"
                        seul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seul3.m5.Text = nombrechiffre & " x"
                        seul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No branch found an anchor and no earlier exit was taken, so triangle3_4 returns to
        ' triangle3_1's position. It was never disabled, so Enabled is left as it is. This also
        ' covers drops at or below the height limit.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_4.Top = triangle3_1.Top
            triangle3_4.Left = triangle3_1.Left
        End If
        ' The counter rises by one per accepted placement. Rejected drops leave the handler
        ' earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
