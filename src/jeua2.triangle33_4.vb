' Handles releasing the mouse over the tile triangle33_4 on the Panel1 board of this form: it
' either snaps the tile next to an already placed tile or sends it back to where triangle33_1
' sits. The handler scans controls named "triangle<n>_<k>" for disabled tiles, which mark tiles
' already placed, and tries three placements in order: to the right of a neighbour, to its left,
' then below it. For each placement it checks neighbour colour codes through couleur_triangle and
' reads neighbour digits through chiffrage, using shared form fields for both. After a snap it
' opens a calculseul form with up to three operations and increments the placed-tile counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The right button swaps the tile, and any other button runs the placement logic. Each of the
    ''' three placement phases writes its result flags and digits into form-level fields, which
    ''' later phases and the calculseul filling read, so the steps must stay in this order. Every
    ''' rejection returns the tile to triangle33_1's position and leaves without opening a form or
    ''' touching the counter.
    ''' </summary>
    Private Sub triangle33_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_4.MouseUpEvent
        ' Button 2 is the right mouse button. It swaps this tile for triangle33_5, which is shown
        ' and brought to the front. The placement logic below does not run afterwards.
        If e.button = 2 Then
            triangle33_4.Visible = False
            triangle33_5.Visible = True
            triangle33_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button (1) clears _mouseDown. Any other button apart from 2 still reaches
        ' the placement logic and leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine neighbour flags are reset on every drop so that results from an earlier drop
        ' cannot make this one open a form or count a tile. trgN marks the main neighbour found in
        ' phase N, trdN the second neighbour, and trhN the third.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the tile's own digits on its g, d and h sides. Each one is paired with a
        ' neighbour's digit in the calculseul rows below.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 9

        ' Phase 1 looks for a placed tile lying about 30 pixels to the left of this tile, so this
        ' tile sits against that tile's "d" side. Only odd suffixes 1, 3 and 5 of triangle1 to
        ' triangle61 are scanned here, and every name is matched by walking all of
        ' Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed neighbours. The tile must also be
                        ' dropped above the line socle1.Top minus triangle1_1.Height; for example,
                        ' with socle1.Top = 500 and a height of 50, the tile's Top must be below
                        ' 450.
                        If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle12_3" gives the key "coul12_3d". couleur_triangle is called
                            ' right after this assignment, and couleur is tested once it returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop tolerance is ±10 pixels on both axes. For example, with
                            ' ctrl.Left = 100, ctrl.Top = 200 and a drop at Left 135, Top 205, the
                            ' result is 135 - 130 = 5 and 205 - 200 = 5, so the tile snaps to
                            ' (130, 200).
                            If ((triangle33_4.Top - ctrl.Top) <= 10 And (triangle33_4.Top - ctrl.Top >= -10)) And (((triangle33_4.Left - (ctrl.Left + 30)) <= 10) And ((triangle33_4.Left - (ctrl.Left + 30)) >= -10)) Then
                                ' Only colour codes 3 or 4 on the neighbour's "d" side accept the
                                ' tile. Any other code sends the tile back and ends the handler.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage writes its result into chiffred, and later
                                    ' chiffrage calls in this handler may write to the same field.
                                    ' The value is therefore copied into chiffre2d at once for
                                    ' calculseul row one.
                                    chiffre2d = chiffred
                                    triangle33_4.Top = ctrl.Top
                                    triangle33_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same marker the
                                    ' scans here use to recognise neighbours. Every later
                                    ' rejection must set it back to True.
                                    triangle33_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A neighbour in range with the wrong colour code returns the
                                    ' tile to triangle33_1's coordinates and ends the handler.
                                    ' trg1 stays 0, so no form is opened and the counter is not
                                    ' changed.
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' The tile has already snapped, so the second and third neighbours are found by exact
        ' pixel equality rather than the ±10 tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A neighbour whose Left is exactly 30 pixels past this tile and
                                ' at the same Top touches its right side. For a tile at (130,
                                ' 200), that is a placed tile at (160, 200), and its "g" colour
                                ' code is checked.
                                If (triangle33_4.Left + 30) = ctrl2.Left And (triangle33_4.Top = ctrl2.Top) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g-side digit is kept in chiffre3g for
                                        ' calculseul row two, and trd1 makes that row get filled.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The tile was disabled when it snapped, so a rejection
                                        ' here also re-enables it so that it is no longer treated
                                        ' as placed.
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        triangle33_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' The third neighbour is a placed tile exactly 53 pixels above this one at the same Left.
        ' Its "b" colour code must be 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a tile at (130, 200) matches a placed tile at (130,
                                ' 147).
                                If (triangle33_4.Top - 53) = ctrl3.Top And (triangle33_4.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds calculseul row three, and trh1 makes
                                        ' that row get filled.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        triangle33_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g

            Next f

        End If
        ' The overlap check scans the even suffixes 2, 4 and 6. If a placed even tile has exactly
        ' this tile's Top and Left, the drop is undone. The name test excludes the tile itself,
        ' because it has an even suffix and may have just been disabled.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                ' Re-enabling removes the tile from the placed set before it moves
                                ' back to triangle33_1's position. The handler then exits, so no
                                ' form is opened and no count is made.
                                triangle33_4.Enabled = True
                                triangle33_4.Top = triangle33_1.Top
                                triangle33_4.Left = triangle33_1.Left
                                triangle33_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i

        Next h
        ' A form opens only when phase 1 found its main neighbour. The second and third neighbours
        ' only add rows to it.
        If trg1 = 1 Then
            ' Each successful drop creates and shows a new calculseul. Its fields are filled after
            ' Show, while it is already on screen.
            Dim calc1 As New calculseul
            calc1.Show()
            ' operation chooses the sign: 1 for "+", 2 for "-", 3 for "x" and 4 for ":". Row one
            ' pairs the neighbour's d digit with this tile's g digit.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":", whichever operand compares greater goes first. For example,
                ' chiffre2d = 4 and chiffre1g = 6 give "6 - 4".
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g

                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) gives 1 or 2. This chooses
                ' at random which operand of the multiplication goes first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g

                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d

                End If
                calc1.signe1.Text = ":"

            End If
            ' Row two pairs the right neighbour's g digit (chiffre3g) with this tile's d digit
            ' (chiffre1d) and uses the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the upper neighbour's b digit (chiffre4b) with this tile's h digit
            ' (chiffre1h).
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4b
                    calc1.chiffre6.Text = chiffre1h
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b

                    End If
                    calc1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = ":"
                End If
            End If

            ' Rows without a matching neighbour show "/" in both operands and the result, and
            ' their result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False

            End If
            ' The total box is disabled only when both optional rows are missing, so a single
            ' operation has no total.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Rows that are missing keep their labels unchanged.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Phase 2 runs only if phase 1 found no right-side neighbour. It looks for a placed tile
        ' about 30 pixels to the right of this tile, so this tile sits against that tile's "g"
        ' side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is measured from ctrl.Left - 30. For example, with
                                ' ctrl.Left = 160 and a drop at 125, the result is 125 - 130 = -5,
                                ' so the tile snaps to 130.
                                If ((triangle33_4.Top - ctrl.Top <= 10 And triangle33_4.Top - ctrl.Top >= -10) And (triangle33_4.Left - (ctrl.Left - 30) <= 10 And triangle33_4.Left - (ctrl.Left - 30) >= -10)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the neighbour's g digit for row one. It
                                        ' is paired with this tile's d digit, which mirrors phase
                                        ' 1.
                                        chiffre2g = chiffreg
                                        triangle33_4.Top = ctrl.Top
                                        triangle33_4.Left = ctrl.Left - 30
                                        triangle33_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-of-neighbour
                                        ' placement.
                                        gauche = 1

                                    Else
                                        ' The tile has not been disabled yet in this branch, so
                                        ' moving it back to triangle33_1's position is enough
                                        ' before exiting.
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' This is an exact match for a placed tile exactly 30 pixels to the left. Its "d"
            ' colour code must be 3 or 4, and its digit goes to chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle33_4.Left - 30 = ctrl2.Left) And (triangle33_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' As in phase 1, the third neighbour sits exactly 53 pixels above. It writes into the
            ' same chiffre4b field that row three reads.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle33_4.Top - 53 = ctrl3.Top And triangle33_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If
            ' This overlap check is the same as after phase 1. It must run before the form is
            ' created so that an overlapping drop opens nothing.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                    triangle33_4.Enabled = True
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    triangle33_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i

            Next h
            ' This form is built from the phase 2 fields only. trg1 is 0 here, so the phase 1 form
            ' block has not run.
            If trg2 = 1 Then
                Dim calc2 As New calculseul
                calc2.Show()
                ' Row one pairs the neighour's g digit with this tile's d digit. Row two
                ' (chiffre3d with chiffre1g) is the mirror of phase 1's row two.
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g

                    End If
                    calc2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g

                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If

                ' Row three uses the same chiffre4b and chiffre1h pairing as in phase 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b

                        End If
                        calc2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If

                ' The "/" placeholders and the disabled boxes follow the same rules as the phase 1
                ' form, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' The multiplier labels apply only to rows that were filled for this phase.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Phase 3 runs only when neither side placement worked. It looks for a placed tile about
        ' 53 pixels above this one, so this tile sits against that tile's "b" side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Both axes use a ±10 window. For example, with ctrl.Top = 200 and
                                ' a drop at Top 258, the result is 258 - 200 - 53 = 5, so the tile
                                ' snaps to Top 253 at the neighbour's Left.
                                If ((triangle33_4.Top - ctrl.Top - 53 <= 10 And triangle33_4.Top - ctrl.Top - 53 >= -10) And (triangle33_4.Left - ctrl.Left <= 10 And triangle33_4.Left - ctrl.Left >= -10)) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The neighbour's b digit goes to chiffre2b and is paired
                                        ' with this tile's h digit in row one.
                                        chiffre2b = chiffreb
                                        triangle33_4.Top = ctrl.Top + 53
                                        triangle33_4.Left = ctrl.Left
                                        triangle33_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Here the second neighbour is a placed tile exactly 30 pixels to the left, and its
            ' "d" code must be 3 or 4. Its digit goes to chiffre3d and is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle33_4.Left - 30) = ctrl2.Left) And (triangle33_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The third neighbour is a placed tile exactly 30 pixels to the right, and its "g"
            ' code must be 1 or 4. Its digit goes to chiffre4g and is paired with chiffre1d, not
            ' with the h digit.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle33_4.Left + 30 = ctrl3.Left) And (triangle33_4.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g

                Next f

            End If

            ' The same exact-position overlap check runs again before any form is built for this
            ' phase.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle33_4" Then
                                    triangle33_4.Enabled = True
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    triangle33_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i

            Next h
            ' trg3 = 1 means this phase snapped the tile. The form then follows the same layout as
            ' the other phases, but with different digit pairings.
            If trg3 = 1 Then
                Dim calc3 As New calculseul
                calc3.Show()
                ' Row one pairs the upper neighbour's b digit with this tile's h digit, using the
                ' same sign and ordering rules.
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h

                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b

                    End If
                    calc3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b

                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's d digit (chiffre3d) with this tile's g digit
                ' (chiffre1g).
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If

                ' Row three pairs the right neighbour's g digit (chiffre4g) with this tile's d
                ' digit (chiffre1d).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g

                        End If
                        calc3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If

                ' The placeholder rules are the same as in the other phases, keyed on trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                ' As before, the multiplier labels are set only for the rows that were filled.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No phase found a neighbour within tolerance, so the tile returns to triangle33_1's
        ' position. It was never disabled, so it still counts as unplaced.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_4.Top = triangle33_1.Top
            triangle33_4.Left = triangle33_1.Left
        End If
        ' At most one phase can snap the tile, so each successful drop adds exactly one to
        ' compteurtriangle, and the new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
