' Handles the mouse release on tile triangle34_4 of form jeua4. A right click swaps the tile for
' triangle34_5; any other release tries to attach the tile to a tile already placed on Panel1.
' There are three attachment modes, tried in order, and each runs only if the earlier ones did not
' snap: 30 pixels right of a placed tile, 30 pixels left of one, or 53 pixels below one. After a
' snap, further neighbors are checked, with colors read through couleur_triangle and numbers
' through chiffrage. Both calls pass their values through the shared fields couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreb. A successful snap fills a new calculseul form with one to
' three number pairs, shows it and increments compteurtriangle. A color mismatch or an occupied
' spot sends the tile back to triangle34_1's position and ends the handler.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle34_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_4.MouseUpEvent
        ' Right button: triangle34_5 is shown in place of this tile. The placement checks below do
        ' not run on a right-button release.
        If e.button = 2 Then
            triangle34_4.Visible = False
            triangle34_5.Visible = True
            triangle34_5.BringToFront()
            ' Because of this early exit, _mouseDown is not changed on a right-button release, and
            ' no tile is counted.
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release with any button other than 1 or 2 skips this
        ' line but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each local holds the form for one attachment mode. The modes are mutually exclusive:
        ' mode two runs only when trg1 is 0, and mode three only when trg1 and trg2 are both 0. So
        ' at most one calculseul form is created per release.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul

        ' All flags are reset on every release. trg1, trg2 and trg3 record which primary
        ' attachment succeeded. trd1–trd3 and trh1–trh3 record whether the second and third pairs
        ' of that mode were found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers. chiffre1g is paired with a neighbor's value read with
        ' suffix "d", chiffre1d with a "g" value, and chiffre1h with a "b" value when the
        ' calculseul rows are filled.
        chiffre1g = 3
        chiffre1d = 8
        chiffre1h = 2

        ' Mode one is the search for a placed tile with this tile sitting 30 pixels to its right.
        ' Candidate names use a from 1 to 61 with odd suffixes 1, 3 and 5. triangle34_4 has an
        ' even suffix, so it never matches its own search.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give "triangle12_3". The name is then looked up by
                ' a full pass over Panel1.Controls, so each release does 183 such passes per
                ' search loop.
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already placed. The Top test only
                        ' allows snapping while this tile is above socle1 by more than the height
                        ' of triangle1_1.
                        If ctrl.Enabled = False And triangle34_4.Top < (socle1.Top - triangle1_1.Height) Then


                            ' "triangle" has 8 characters, so Mid from position 9 returns the rest
                            ' of the name. For "triangle12_3" that is "12_3", which gives
                            ' "coul12_3d"; a length of 12 covers the longest name, "triangle61_5".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is read right
                            ' after it. The color lookup is handed over through these two shared
                            ' fields, so the order of the two lines matters.
                            couleur_triangle()


                            ' This is a ±10 pixel window around the spot 30 pixels right of ctrl,
                            ' at the same Top. Example: ctrl at Left 100, Top 200 and this tile at
                            ' Left 137, Top 195. The Left gap is 137 − 130 = 7 and the Top gap is
                            ' −5, so the tile snaps to 130, 200.
                            If triangle34_4.Top - ctrl.Top <= 10 And triangle34_4.Top - ctrl.Top >= -10 And triangle34_4.Left - (ctrl.Left + 30) <= 10 And triangle34_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only colors 3 or 4 on the neighbor's "d" side accept this tile.
                                ' Any other value rejects the drop at once.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage is fed through chiffre and leaves its result in
                                    ' chiffred. The value is copied to chiffre2d right away
                                    ' because later chiffrage calls overwrite chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is snapped to an exact position and then disabled
                                    ' so it counts as placed. The later neighbor and occupancy
                                    ' tests compare coordinates with plain equality, so they
                                    ' depend on this exact snap.
                                    triangle34_4.Top = ctrl.Top
                                    triangle34_4.Left = ctrl.Left + 30
                                    triangle34_4.Enabled = False
                                    ' The outer loops keep running after a match. Another disabled
                                    ' tile that also passes the window test is then evaluated
                                    ' against the already snapped position.
                                    trg1 = 1

                                Else

                                    ' On rejection the tile returns to triangle34_1's coordinates
                                    ' and the handler exits. No form is shown and compteurtriangle
                                    ' is unchanged.
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second pair of mode one looks for a placed tile exactly 30 pixels right of the
        ' snapped tile, checked on that tile's "g" side.
        If trg1 = 1 Then


            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Exact equality is used. With the tile snapped to Left 130, Top
                                ' 200, a neighbor qualifies only at Left 160, Top 200.
                                If triangle34_4.Left + 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then


                                    ' Colors 1 or 4 accept this pair; the value is copied from
                                    ' chiffreg into chiffre3g before the next chiffrage call.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The tile was disabled when it snapped, so rejection here
                                        ' re-enables it as well as moving it back. Otherwise it
                                        ' would stay disabled at triangle34_1's position.
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        triangle34_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' The third pair of mode one looks for a placed tile directly above, with the same Left
        ' and a Top exactly 53 pixels smaller, checked on its "b" side.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a tile snapped at Top 200 matches a disabled tile at
                                ' Top 147 with the same Left.
                                If triangle34_4.Top - 53 = ctrl3.Top And triangle34_4.Left = ctrl3.Left Then


                                    ' Colors 2 or 4 accept; the result is taken from chiffreb into
                                    ' chiffre4b, which mode two also writes for its own third
                                    ' pair.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        triangle34_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' This occupancy check scans the even-suffixed names 2, 4 and 6. If a placed one sits at
        ' exactly this tile's position, the drop is undone. The check runs whether or not mode one
        ' snapped.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from finding itself once it has been
                            ' disabled by the snap.
                            If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then

                                ' Moving the tile back and re-enabling it undoes any snap made
                                ' above before the handler exits, so no form is created.
                                triangle34_4.Enabled = True
                                triangle34_4.Top = triangle34_1.Top
                                triangle34_4.Left = triangle34_1.Left
                                triangle34_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' The calculseul form is shown before its fields are filled. Row one always gets a pair;
        ' rows two and three are filled only when their flags are set.
        If trg1 = 1 Then

            calculseul1 = New calculseul()
            calculseul1.Show()

            ' operation selects the sign. 1 writes the pair in fixed order with "+", 2 and 4 put
            ' the larger value first, and 3 orders the pair at random with "x". Any other value
            ' leaves row one's labels as the form created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 5 and chiffre1g = 3 gives "5 - 3". If chiffre2d is 3, the
                ' else branch writes "3 - 3", which is the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd before the coin flip for the operand order.
                Randomize()

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2. Each value picks one operand order.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"
            End If

            ' Row two pairs the right-hand neighbor's chiffre3g with this tile's chiffre1d. It
            ' uses the same sign and ordering rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = ":"
                End If

            End If

            ' Row three pairs the upper neighbor's chiffre4b with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If

            ' A missing second pair is shown as "/" and its result box is disabled so nothing can
            ' be entered there.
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

            ' The total box is disabled only when neither the second nor the third pair exists,
            ' leaving a single calculation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every filled row gets the multiplier text made from
            ' nombrechiffre. Rows shown as "/" are left without one.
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


        ' Mode two runs only when mode one did not snap and places the tile 30 pixels left of a
        ' placed tile.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_4.Top < (socle1.Top - triangle1_1.Height) Then


                                ' The neighbor's "g" side is read here because this tile now sits
                                ' on its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Left 100, Top 200 and this tile at Left 65, Top
                                ' 204. The Left gap is 65 − 70 = −5 and the Top gap is 4, so the
                                ' tile snaps to 70, 200.
                                If triangle34_4.Top - ctrl.Top <= 10 And triangle34_4.Top - ctrl.Top >= -10 And triangle34_4.Left - (ctrl.Left - 30) <= 10 And triangle34_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colors 1 or 4 accept, and the number is taken from chiffreg
                                    ' into chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_4.Top = ctrl.Top
                                        triangle34_4.Left = ctrl.Left - 30
                                        triangle34_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch and is not read
                                        ' in this handler.
                                        gauche = 1

                                    Else
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second pair of mode two is a placed tile exactly 30 pixels further left, checked
            ' on its "d" side with colors 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Example: snapped at Left 70, a neighbor qualifies only at
                                    ' Left 40 with the same Top.
                                    If triangle34_4.Left - 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' The third pair of mode two is again the tile exactly 53 pixels above, with colors 2
            ' or 4.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle34_4.Top - 53 = ctrl3.Top And triangle34_4.Left = ctrl3.Left Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the same occupancy scan as in mode one. It undoes the mode-two snap if a
            ' placed even-suffixed tile shares the exact position.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then

                                    triangle34_4.Enabled = True
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left
                                    triangle34_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' The form rows for mode two pair chiffre2g with chiffre1d, chiffre3d with chiffre1g
            ' and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                calculseul2 = New calculseul()
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first for subtraction. Example: chiffre2g = 2 and
                    ' chiffre1d = 8 gives "8 - 2".
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = ":"
                End If

                ' Row two is filled only if the left-hand neighbor was accepted.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' These are the same "/" placeholders and disabled boxes as mode one, driven by
                ' trd2 and trh2.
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

        ' Mode three runs only when neither horizontal mode snapped and places the tile 53 pixels
        ' below a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_4.Top < (socle1.Top - triangle1_1.Height) Then


                                ' The upper tile's "b" side is read because this tile would sit
                                ' beneath it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' Example: ctrl at Top 100, Left 50 and this tile at Top 160, Left
                                ' 45. The Top gap is 160 − 100 − 53 = 7 and the Left gap is −5, so
                                ' the tile snaps to Top 153, Left 50.
                                If triangle34_4.Top - ctrl.Top - 53 <= 10 And triangle34_4.Top - ctrl.Top - 53 >= -10 And triangle34_4.Left - ctrl.Left <= 10 And triangle34_4.Left - ctrl.Left >= -10 Then


                                    ' Colors 2 or 4 accept, and the number is taken from chiffreb
                                    ' into chiffre2b.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap adds 53 to ctrl.Top, matching the offset used
                                        ' in the window test above.
                                        triangle34_4.Top = ctrl.Top + 53
                                        triangle34_4.Left = ctrl.Left
                                        triangle34_4.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second pair of mode three is a placed tile exactly 30 pixels to the left on the
            ' same row, checked on its "d" side with colors 3 or 4.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle34_4.Left - 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' The third pair of mode three is a placed tile exactly 30 pixels to the right,
            ' checked on its "g" side with colors 1 or 4. Its number goes into chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle34_4.Left + 30 = ctrl3.Left And triangle34_4.Top = ctrl3.Top Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the occupancy scan for mode three, with the same exact-position rule and
            ' undo as the other modes.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then

                                    triangle34_4.Enabled = True
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left
                                    triangle34_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The form rows for mode three pair chiffre2b with chiffre1h, chiffre3d with chiffre1g
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                calculseul3 = New calculseul()
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2b = 6 and chiffre1h = 2 gives "6 - 2".
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If

                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If

                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = ":"
                    End If

                End If

                ' Row three is filled only if the right-hand neighbor was accepted; otherwise the
                ' placeholders below mark it.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' These are the same "/" placeholders and disabled boxes, driven by trd3 and trh3.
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


        ' If no mode snapped, the tile returns to triangle34_1's position. This reached point
        ' means no rejection exit happened, so the drop simply missed every window.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' The tile was never disabled on this path, so only its position needs resetting.
            triangle34_4.Top = triangle34_1.Top
            triangle34_4.Left = triangle34_1.Left

        End If

        ' A drop that snapped and passed every later check increments compteurtriangle once, and
        ' compteur shows the new count. Rejections exit earlier and skip this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
