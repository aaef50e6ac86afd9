' Handles a mouse release on tile triangle48_2 inside Panel1. It tries to snap the tile against an
' already placed (disabled) tile, checks the colour keys of each neighbour it then touches, and
' opens a calculseul form with one arithmetic row per accepted pairing. Three placements are tried
' in a fixed order: 30 pixels right of a placed tile, 30 pixels left, then 53 pixels below. A
' later placement runs only when no earlier one set its flag. Data moves through shared fields:
' couleur1 and chiffre are set before couleur_triangle and chiffrage, and couleur, chiffred,
' chiffreg and chiffreb are read right after them. A rejected drop puts the tile back at
' triangle48_1's Top and Left and leaves through Exit Sub.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release. An e.button of 2 takes the swap path; every other value goes
    ''' through placement. Each scan below builds candidate names of the form
    ''' "triangle&lt;n&gt;_&lt;k&gt;" and compares them against every control in Panel1.Controls.
    ''' </summary>
    Private Sub triangle48_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_2.MouseUpEvent

        ' Button 2 (right) swaps this tile for triangle48_3, shown on top. The placement checks
        ' below do not run afterwards.
        If e.button = 2 Then
            ' Only Visible and z-order change here. Neither tile is moved, so triangle48_3 shows
            ' at its own current Top and Left.
            triangle48_2.Visible = False
            triangle48_3.Visible = True
            triangle48_3.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release of any other button except 2 still runs the
        ' placement checks and leaves that flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are shared fields, so they are zeroed on every release. trg1, trg2 and
        ' trg3 record which placement snapped. The trd and trh flags record whether a second and a
        ' third neighbour were accepted. Stale values from an earlier drop would otherwise start
        ' later blocks or fill form rows that no longer apply.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own three numbers are fixed at 4, 7 and 2 on every release. Each neighbour
        ' number found below is paired with one of them in a calculseul row; for example, the
        ' first placement pairs chiffre2d with chiffre1g.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 2


        ' First placement: find a placed tile that this one can sit 30 pixels to the right of.
        ' Names are built for suffixes 1, 3 and 5 of groups 1 to 61, which gives 183 names, and
        ' each name costs a full pass over Panel1.Controls. Even-suffix tiles are not snap
        ' targets; they are only checked for overlap further down.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only when it is disabled, which is how a placed tile
                        ' is marked (this tile disables itself when it snaps). It also counts only
                        ' while triangle48_2.Top is less than socle1.Top minus triangle1_1.Height,
                        ' so a drop lower than that is never snapped in this pass.
                        If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_3" gives couleur1 = "coul12_3d". The key is
                            ' set before couleur_triangle runs and couleur is read afterwards. The
                            ' lookup is made for every placed candidate, before any distance test.
                            couleur1 = "coul" & Mid(ctrl.Name, 9, 12) & "d"
                            couleur_triangle()

                            ' Uses a tolerance of ±10 pixels on both axes around a slot at the
                            ' candidate's Top and 30 pixels to the right of its Left. Example: a
                            ' candidate at Top 100, Left 200 gives the slot (100, 230). A drop at
                            ' Top 106, Left 222 is 6 and −8 away, so it is accepted and snapped
                            ' exactly to (100, 230).
                            If triangle48_2.Top - ctrl.Top <= 10 And triangle48_2.Top - ctrl.Top >= -10 And (triangle48_2.Left - (ctrl.Left + 30) <= 10 And triangle48_2.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 1 or 4 is accepted on this side. Any other value on
                                ' a candidate within range rejects the drop at once, even if a
                                ' candidate scanned later would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre repeats the key used for couleur1. chiffred is read
                                    ' straight after chiffrage and copied into chiffre2d before
                                    ' any later call reuses the shared field.
                                    chiffre = "coul" & Mid(ctrl.Name, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snaps the tile exactly to the slot, then disables it so it
                                    ' counts as placed in the overlap scan and in later drops.
                                    ' Setting trg1 = 1 selects the first form layout and stops the
                                    ' other two placements from running.
                                    triangle48_2.Top = ctrl.Top
                                    triangle48_2.Left = ctrl.Left + 30
                                    triangle48_2.Enabled = False

                                    trg1 = 1
                                Else
                                    ' On a rejected colour, the tile returns to triangle48_1's Top
                                    ' and Left. Nothing after this runs, including the counter
                                    ' update at the end.
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a

        ' Second neighbour for the first placement: a placed odd-suffix tile exactly 30 pixels
        ' further right at the same Top. Exact equality is used because triangle48_2 has just been
        ' moved onto a snapped coordinate.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This reads the candidate's "g" key rather than its "d" key, and
                                ' only couleur 3 or 4 passes.
                                couleur1 = "coul" & Mid(ctrl2.Name, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_2.Left + 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(ctrl2.Name, 9, 12) & "g"
                                        chiffrage()
                                        ' The accepted number is kept in chiffre3g. trd1 = 1
                                        ' switches on the second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        triangle48_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c

        End If

        ' Third neighbour: a placed tile exactly 53 pixels higher (Top − 53) at the same Left. Its
        ' "b" key accepts any couleur from 1 to 4, so only a value outside that range rejects the
        ' drop.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(ctrl3.Name, 9, 12) & "b"
                                couleur_triangle()

                                If triangle48_2.Top - 53 = ctrl3.Top And triangle48_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(ctrl3.Name, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper neighbour's number goes to chiffre4b. trh1 = 1
                                        ' switches on the third row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        triangle48_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If

        ' Overlap guard against even-suffix tiles 2, 4 and 6. If any placed one sits at exactly
        ' this tile's Top and Left, the drop is undone. The name test excludes triangle48_2
        ' itself, because it has just been disabled and would otherwise always match its own
        ' position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then

                                ' Re-enables the tile and moves it back to triangle48_1's place.
                                ' Leaving here means no calculseul form opens and the counter is
                                ' not raised.
                                triangle48_2.Enabled = True
                                triangle48_2.Top = triangle48_1.Top
                                triangle48_2.Left = triangle48_1.Left
                                triangle48_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        ' Builds the exercise form only when the first placement snapped. Show is non-modal, so it
        ' returns at once and the labels below are filled on the visible form.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()

            ' operation picks the sign used by every row: 1 is "+", 2 is "-", 3 is "x" and 4 is
            ' ":". Any other value leaves the row labels as the form created them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger number is written first, so a difference is never
                ' negative and the dividend is the bigger value. Example: chiffre2d = 3 and
                ' chiffre1g = 4 gives 4 - 3. On a tie the Else branch puts chiffre1g first, which
                ' shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal odds. The draw only decides which factor is shown first.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If


            ' Row 2 pairs the right-hand neighbour's chiffre3g with this tile's chiffre1d, using
            ' the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the upper neighbour's chiffre4b with this tile's chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is filled with "/" and its result box is disabled, so only
            ' rows that have a pairing accept input.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With neither extra neighbour, the total box is disabled too, leaving row 1 as the
            ' only exercise on the form.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's two m labels get nombrechiffre followed
            ' by " x"; for example, nombrechiffre 3 shows "3 x". Labels m1 and m2 are always set,
            ' m3 and m4 only with a second neighbour, and m5 and m6 only with a third.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only when the first did not snap: the tile may sit 30 pixels to
        ' the left of a placed odd-suffix tile. The name scan and the socle1 height rule are the
        ' same as in the first pass.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then

                                ' This mirrors the first pass: the candidate's "g" key is used and
                                ' couleur 3 or 4 is required.
                                couleur1 = "coul" & Mid(ctrl.Name, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a candidate at Left 200 gives the slot Left 170. A drop
                                ' at Left 178 gives 178 − 170 = 8, which is within 10, so the tile
                                ' snaps to 170 at the candidate's Top.
                                If triangle48_2.Top - ctrl.Top <= 10 And triangle48_2.Top - ctrl.Top >= -10 And triangle48_2.Left - (ctrl.Left - 30) <= 10 And triangle48_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(ctrl.Name, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' Snaps and disables the tile as in the first placement.
                                        ' trg2 and gauche are both set to 1, and gauche is set
                                        ' only on this path.
                                        triangle48_2.Top = ctrl.Top
                                        triangle48_2.Left = ctrl.Left - 30
                                        triangle48_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' Second neighbour on the left: a placed tile exactly 30 pixels further left at the
            ' same Top, read through its "d" key with couleur 1 or 4. Its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(ctrl2.Name, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_2.Left - 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(ctrl2.Name, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' Upper neighbour check, using the same offsets and accepted colours as the first
            ' placement. It writes chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(ctrl3.Name, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle48_2.Top - 53 = ctrl3.Top And triangle48_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(ctrl3.Name, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' Same even-suffix overlap guard as before. It runs even when trg2 stayed 0, so a drop
            ' that snapped nowhere but lands exactly on a placed even-suffix tile is also sent
            ' back.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then

                                    triangle48_2.Enabled = True
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    triangle48_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            ' Layout for the left placement. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first ordering as the first layout, now between chiffre2g and
                    ' chiffre1d.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If


                ' Row 2 is filled only when the far-left neighbour was accepted. Otherwise the "/"
                ' masking below overwrites these labels.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' The "/" masking and disabled result boxes follow trd2 and trh2 exactly as in the
                ' first layout.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' Multiplier labels are written only for rows that were not masked, as in the
                ' first layout.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third placement, tried only when neither side placement snapped. The tile sits 53 pixels
        ' below a placed odd-suffix tile at the same Left and is matched through the candidate's
        ' "b" key, where couleur 1 to 4 are all accepted.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(ctrl.Name, 9, 12) & "b"
                                couleur_triangle()

                                ' Uses the same ±10 tolerance on both axes around (ctrl.Top + 53,
                                ' ctrl.Left). Example: a candidate at Top 100, Left 200 and a drop
                                ' at Top 145, Left 205 give 145 − 100 − 53 = −8 and 5, so the tile
                                ' snaps to (153, 200).
                                If triangle48_2.Top - ctrl.Top - 53 <= 10 And triangle48_2.Top - ctrl.Top - 53 >= -10 And (triangle48_2.Left - ctrl.Left <= 10 And triangle48_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(ctrl.Name, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle48_2.Top = ctrl.Top + 53
                                        triangle48_2.Left = ctrl.Left
                                        triangle48_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' With the tile below, the extra neighbours are beside it. The tile 30 pixels to the
            ' left is read through "d" (couleur 1 or 4) into chiffre3d. No check at Top − 53 is
            ' made here, because that position holds the tile it snapped to.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(ctrl2.Name, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_2.Left - 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(ctrl2.Name, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' The tile 30 pixels to the right is read through "g" (couleur 3 or 4). Its number
            ' goes to chiffre4g and sets trh3, which switches on row 3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(ctrl3.Name, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle48_2.Left + 30 = ctrl3.Left And triangle48_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(ctrl3.Name, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' Overlap guard once more, run before the third layout is shown.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then

                                    triangle48_2.Enabled = True
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    triangle48_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Layout for the lower placement. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first ordering again. Example: chiffre2b = 5 and chiffre1h = 2 shows
                    ' 5 - 2, or 5 : 2 for division.
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If


                ' Row 3 here takes the right-hand neighbour rather than an upper one, so it is
                ' paired with this tile's chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Masking and multiplier labels follow trd3 and trh3 exactly as in the other two
                ' layouts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If

        ' When no placement snapped, the tile goes back to triangle48_1's position. Its Enabled
        ' state is not changed here, since only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_2.Top = triangle48_1.Top
            triangle48_2.Left = triangle48_1.Left
        End If

        ' A successful snap raises compteurtriangle by one and shows it in compteur. Rejected
        ' drops left through Exit Sub earlier and never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
