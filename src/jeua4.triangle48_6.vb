' Handles the release of the draggable triangle piece triangle48_6 on Panel1. A right click swaps
' it for triangle48_1. A left release tries three placements in turn: to the right of, to the left
' of, or below a placed (disabled) triangle whose name ends in _1, _3 or _5. For each touching
' side, the side name goes through couleur1/couleur_triangle to be checked and through
' chiffre/chiffrage to get its number, and any mismatch sends the piece back to triangle48_1's
' position. When a placement holds and no other placed even-numbered piece occupies the same spot,
' a calculseul window opens with one to three arithmetic rows built from the paired numbers, and
' the placement counter goes up.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' After a left release the piece ends either snapped next to a placed triangle or back at
    ''' triangle48_1's position. Each early Exit Sub below also skips the calculseul window and the
    ''' counter at the end.
    ''' </summary>
    Private Sub triangle48_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_6.MouseUpEvent


        ' A right release swaps this piece for triangle48_1 and brings that one to the top of
        ' Panel1's drawing order. All placement logic is skipped, so no flag, counter or window
        ' changes.
        If e.button = 2 Then
            triangle48_6.Visible = False
            triangle48_1.Visible = True
            triangle48_1.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears the drag flag. A release with any other button value except
        ' 2 still runs the placement checks below.
        If e.button = 1 Then _mouseDown = False

        ' Nine result flags, three per placement attempt. The trg flag records that the anchor
        ' matched, and the trd and trh flags record the two further neighbour checks. They must
        ' start at zero because later blocks read them to choose which attempt runs and which
        ' exercise rows are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own numbers on its left (g), right (d) and upper (h) sides. Every exercise
        ' row pairs one of them with the number on the side of the triangle it touches.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1h = 7

        ' First attempt: the piece may have been dropped just to the right of a placed triangle.
        ' Names triangle1_1 through triangle61_5 (odd suffixes only) are built and matched by
        ' scanning every control in Panel1, so a name with no control is skipped without error.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count as placed. The piece must also be higher
                        ' than socle1's Top by at least triangle1_1's height, so drops near or
                        ' below socle1 never snap to an anchor in any attempt.
                        If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle". For
                            ' triangle12_3, couleur1 becomes "coul12_3d", naming that triangle's
                            ' right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' The couleur tests below are made right after this call, so couleur1
                            ' must already name the side being checked.
                            couleur_triangle()

                            ' Tolerance box of 10 pixels around the slot 30 pixels right of the
                            ' anchor on the same row. Example: anchor at Left 100, Top 200; piece
                            ' dropped at Left 138, Top 195. The differences are 138 - 130 = 8 and
                            ' 195 - 200 = -5, both inside, so it snaps.
                            If triangle48_6.Top - ctrl.Top <= 10 And triangle48_6.Top - ctrl.Top >= -10 And triangle48_6.Left - (ctrl.Left + 30) <= 10 And triangle48_6.Left - (ctrl.Left + 30) >= -10 Then


                                ' The anchor's right side accepts codes 1 to 4. Any other code
                                ' rejects the drop before a number is read.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given the same side name, and its answer for a
                                    ' right side is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Aligns the piece exactly to the grid slot and disables it so
                                    ' it counts as placed. The neighbour tests that follow use
                                    ' exact equality, so they depend on these aligned coordinates.
                                    triangle48_6.Top = ctrl.Top
                                    triangle48_6.Left = ctrl.Left + 30
                                    triangle48_6.Enabled = False
                                    ' trg1 gates the neighbour checks, the calculseul window and
                                    ' the counter, and it stops the second and third attempts from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the piece returns home and the handler leaves
                                    ' at once, so no other attempt, window or counter update
                                    ' happens.
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' With the piece snapped, this looks for a placed triangle exactly 30 pixels further right
        ' on the same Top. Its left side is then matched against this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact comparison works here only because the piece was just
                                ' aligned to the anchor's coordinates.
                                If triangle48_6.Left + 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                    ' A left side accepts only codes 1 or 4. When it matches, its
                                    ' number feeds the second exercise row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap. The piece goes
                                        ' home and is re-enabled so it can be dragged again, and
                                        ' the handler exits before any window opens.
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Checks the placed triangle directly above, at exactly 53 pixels higher and the same
        ' Left. Its lower (b) side faces this piece's upper side.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle48_6.Top - 53 = ctrl3.Top And triangle48_6.Left = ctrl3.Left Then
                                    ' A lower side accepts only codes 3 or 4. Its number, read
                                    ' from chiffreb, fills chiffre4b for the third row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Occupancy check: names ending _2, _4 or _6 are scanned for any disabled one sitting at
        ' exactly the same Top and Left as this piece. A hit undoes the drop and exits before any
        ' window or counter change. The check runs whether or not the anchor search snapped.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Excluding its own name matters because this piece is itself disabled
                            ' and even-numbered once snapped, so it would otherwise always match
                            ' itself.
                            If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                                triangle48_6.Enabled = True
                                triangle48_6.Top = triangle48_1.Top
                                triangle48_6.Left = triangle48_1.Left
                                triangle48_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Opens a calculseul window for a successful first attempt. Row one pairs chiffre2d (the
        ' anchor's right number) with chiffre1g (this piece's left number). Show is modeless, so
        ' the fields are filled after the window appears and the handler keeps running.
        If trg1 = 1 Then
            Dim newForm As New calculseul
            newForm.Show()
            ' operation selects the arithmetic written into signe1: 1 is "+", 2 is "-", 3 is "x"
            ' and 4 is ":". Any other value leaves the row's number and sign fields as the form
            ' created them.
            If operation = 1 Then
                newForm.chiffre1.Text = chiffre2d
                newForm.chiffre2.Text = chiffre1g
                newForm.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. With chiffre2d = 9 and chiffre1g = 2
                ' the row reads 9 - 2, and with chiffre2d = 1 it reads 2 - 1. Equal numbers fall
                ' to the Else branch, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    newForm.chiffre1.Text = chiffre2d
                    newForm.chiffre2.Text = chiffre1g
                Else
                    newForm.chiffre1.Text = chiffre1g
                    newForm.chiffre2.Text = chiffre2d
                End If
                newForm.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, which swaps the operand order
                ' for multiplication.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    newForm.chiffre1.Text = chiffre2d
                    newForm.chiffre2.Text = chiffre1g
                Else
                    newForm.chiffre1.Text = chiffre1g
                    newForm.chiffre2.Text = chiffre2d
                End If
                newForm.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair the same way subtraction does, larger number first.
                If chiffre2d > chiffre1g Then
                    newForm.chiffre1.Text = chiffre2d
                    newForm.chiffre2.Text = chiffre1g
                Else
                    newForm.chiffre1.Text = chiffre1g
                    newForm.chiffre2.Text = chiffre2d
                End If
                newForm.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's left number chiffre3g with this piece's right number chiffre1d, using
            ' the same ordering per operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    newForm.chiffre3.Text = chiffre3g
                    newForm.chiffre4.Text = chiffre1d
                    newForm.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        newForm.chiffre3.Text = chiffre3g
                        newForm.chiffre4.Text = chiffre1d
                    Else
                        newForm.chiffre3.Text = chiffre1d
                        newForm.chiffre4.Text = chiffre3g
                    End If
                    newForm.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newForm.chiffre3.Text = chiffre3g
                        newForm.chiffre4.Text = chiffre1d
                    Else
                        newForm.chiffre3.Text = chiffre1d
                        newForm.chiffre4.Text = chiffre3g
                    End If
                    newForm.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        newForm.chiffre3.Text = chiffre3g
                        newForm.chiffre4.Text = chiffre1d
                    Else
                        newForm.chiffre3.Text = chiffre1d
                        newForm.chiffre4.Text = chiffre3g
                    End If
                    newForm.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the triangle above matched. It pairs chiffre4b
            ' with this piece's upper number chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    newForm.chiffre5.Text = chiffre4b
                    newForm.chiffre6.Text = chiffre1h
                    newForm.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        newForm.chiffre5.Text = chiffre4b
                        newForm.chiffre6.Text = chiffre1h
                    Else
                        newForm.chiffre5.Text = chiffre1h
                        newForm.chiffre6.Text = chiffre4b
                    End If
                    newForm.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newForm.chiffre5.Text = chiffre4b
                        newForm.chiffre6.Text = chiffre1h
                    Else
                        newForm.chiffre5.Text = chiffre1h
                        newForm.chiffre6.Text = chiffre4b
                    End If
                    newForm.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        newForm.chiffre5.Text = chiffre4b
                        newForm.chiffre6.Text = chiffre1h
                    Else
                        newForm.chiffre5.Text = chiffre1h
                        newForm.chiffre6.Text = chiffre4b
                    End If
                    newForm.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in its numbers and answer box, and that
            ' answer box is disabled so only real exercises can be answered.
            If trd1 = 0 Then
                newForm.chiffre3.Text = "/"
                newForm.chiffre4.Text = "/"
                newForm.resultat2.Text = "/"
                newForm.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                newForm.chiffre5.Text = "/"
                newForm.chiffre6.Text = "/"
                newForm.resultat3.Text = "/"
                newForm.resultat3.Enabled = False
            End If
            ' When only row one exists, the total box is also filled with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                newForm.total.Text = "/"
                newForm.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each row that exists get nombrechiffre
            ' followed by " x". Labels of rows that were not filled are left unchanged.
            If chiffremultiple = 1 Then
                newForm.m1.Text = nombrechiffre & " x"
                newForm.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    newForm.m3.Text = nombrechiffre & " x"
                    newForm.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    newForm.m5.Text = nombrechiffre & " x"
                    newForm.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when the first found no anchor: the piece may have been dropped
        ' just left of a placed triangle. The anchor's left side then meets this piece's right
        ' side.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same 10-pixel box, now centred on anchor Left - 30. Example:
                                ' anchor at Left 100, Top 200; piece at Left 65, Top 207. The
                                ' differences are 65 - 70 = -5 and 7, so the piece snaps to Left
                                ' 70, Top 200.
                                If triangle48_6.Top - ctrl.Top <= 10 And triangle48_6.Top - ctrl.Top >= -10 And triangle48_6.Left - (ctrl.Left - 30) <= 10 And triangle48_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's left side accepts only codes 1 or 4. Its
                                    ' number, read from chiffreg, fills chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_6.Top = ctrl.Top
                                        triangle48_6.Left = ctrl.Left - 30
                                        triangle48_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch of the handler.
                                        gauche = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Neighbour further left: a placed triangle exactly 30 pixels left at the same Top.
            ' Its right side must carry a code from 1 to 4, and its number fills chiffre3d and
            ' sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle48_6.Left - 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Checks the triangle above exactly as the first attempt does, filling chiffre4b and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle48_6.Top - 53 = ctrl3.Top And triangle48_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The same occupancy check as after the first attempt. It also runs when this attempt
            ' found no anchor, in which case the piece still sits where it was dropped.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                                    triangle48_6.Enabled = True
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    triangle48_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Row pairs here are chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
            ' with chiffre1h. Each row follows the same ordering and random-swap rules as in the
            ' first attempt.
            If trg2 = 1 Then
                Dim newForm As New calculseul
                newForm.Show()
                If operation = 1 Then
                    newForm.chiffre1.Text = chiffre2g
                    newForm.chiffre2.Text = chiffre1d
                    newForm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        newForm.chiffre1.Text = chiffre2g
                        newForm.chiffre2.Text = chiffre1d
                    Else
                        newForm.chiffre1.Text = chiffre1d
                        newForm.chiffre2.Text = chiffre2g
                    End If
                    newForm.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newForm.chiffre1.Text = chiffre2g
                        newForm.chiffre2.Text = chiffre1d
                    Else
                        newForm.chiffre1.Text = chiffre1d
                        newForm.chiffre2.Text = chiffre2g
                    End If
                    newForm.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        newForm.chiffre1.Text = chiffre2g
                        newForm.chiffre2.Text = chiffre1d
                    Else
                        newForm.chiffre1.Text = chiffre1d
                        newForm.chiffre2.Text = chiffre2g
                    End If
                    newForm.signe1.Text = ":"
                End If
                ' The second row needs the left-hand neighbour match recorded in trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        newForm.chiffre3.Text = chiffre3d
                        newForm.chiffre4.Text = chiffre1g
                        newForm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            newForm.chiffre3.Text = chiffre3d
                            newForm.chiffre4.Text = chiffre1g
                        Else
                            newForm.chiffre3.Text = chiffre1g
                            newForm.chiffre4.Text = chiffre3d
                        End If
                        newForm.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newForm.chiffre3.Text = chiffre3d
                            newForm.chiffre4.Text = chiffre1g
                        Else
                            newForm.chiffre3.Text = chiffre1g
                            newForm.chiffre4.Text = chiffre3d
                        End If
                        newForm.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            newForm.chiffre3.Text = chiffre3d
                            newForm.chiffre4.Text = chiffre1g
                        Else
                            newForm.chiffre3.Text = chiffre1g
                            newForm.chiffre4.Text = chiffre3d
                        End If
                        newForm.signe2.Text = ":"
                    End If
                End If
                ' The third row needs the match with the triangle above recorded in trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        newForm.chiffre5.Text = chiffre4b
                        newForm.chiffre6.Text = chiffre1h
                        newForm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            newForm.chiffre5.Text = chiffre4b
                            newForm.chiffre6.Text = chiffre1h
                        Else
                            newForm.chiffre5.Text = chiffre1h
                            newForm.chiffre6.Text = chiffre4b
                        End If
                        newForm.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newForm.chiffre5.Text = chiffre4b
                            newForm.chiffre6.Text = chiffre1h
                        Else
                            newForm.chiffre5.Text = chiffre1h
                            newForm.chiffre6.Text = chiffre4b
                        End If
                        newForm.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            newForm.chiffre5.Text = chiffre4b
                            newForm.chiffre6.Text = chiffre1h
                        Else
                            newForm.chiffre5.Text = chiffre1h
                            newForm.chiffre6.Text = chiffre4b
                        End If
                        newForm.signe3.Text = ":"
                    End If
                End If
                ' Handling of missing rows mirrors the first attempt, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    newForm.chiffre3.Text = "/"
                    newForm.chiffre4.Text = "/"
                    newForm.resultat2.Text = "/"
                    newForm.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    newForm.chiffre5.Text = "/"
                    newForm.chiffre6.Text = "/"
                    newForm.resultat3.Text = "/"
                    newForm.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    newForm.total.Text = "/"
                    newForm.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    newForm.m1.Text = nombrechiffre & " x"
                    newForm.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        newForm.m3.Text = nombrechiffre & " x"
                        newForm.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        newForm.m5.Text = nombrechiffre & " x"
                        newForm.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when neither side placement snapped: the piece may have been
        ' dropped under a placed triangle. The anchor's lower (b) side then meets this piece's
        ' upper side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The box is centred 53 pixels below the anchor at the same Left.
                                ' Example: anchor at Top 200, Left 100; piece at Top 258, Left 96.
                                ' The differences are 258 - 200 - 53 = 5 and -4, both inside, so
                                ' the piece snaps to Top 253, Left 100.
                                If triangle48_6.Top - ctrl.Top - 53 <= 10 And triangle48_6.Top - ctrl.Top - 53 >= -10 And triangle48_6.Left - ctrl.Left <= 10 And triangle48_6.Left - ctrl.Left >= -10 Then


                                    ' The anchor's lower side accepts only codes 3 or 4. Its
                                    ' number, read from chiffreb, fills chiffre2b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle48_6.Top = ctrl.Top + 53
                                        triangle48_6.Left = ctrl.Left
                                        triangle48_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Neighbour on the left in the new row: exactly 30 pixels left at the same Top. Its
            ' right side, with codes 1 to 4, fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle48_6.Left - 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Neighbour on the right: exactly 30 pixels right at the same Top. Its left side, with
            ' codes 1 or 4, fills chiffre4g and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle48_6.Left + 30 = ctrl3.Left And triangle48_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The same occupancy check as in the earlier attempts, run before any window opens for
            ' this attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                                    triangle48_6.Enabled = True
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    triangle48_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Row pairs here are chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d. The second and third rows therefore come from the left and right
            ' neighbours, not from a triangle above.
            If trg3 = 1 Then
                Dim newForm As New calculseul
                newForm.Show()
                If operation = 1 Then
                    newForm.chiffre1.Text = chiffre2b
                    newForm.chiffre2.Text = chiffre1h
                    newForm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        newForm.chiffre1.Text = chiffre2b
                        newForm.chiffre2.Text = chiffre1h
                    Else
                        newForm.chiffre1.Text = chiffre1h
                        newForm.chiffre2.Text = chiffre2b
                    End If
                    newForm.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newForm.chiffre1.Text = chiffre2b
                        newForm.chiffre2.Text = chiffre1h
                    Else
                        newForm.chiffre1.Text = chiffre1h
                        newForm.chiffre2.Text = chiffre2b
                    End If
                    newForm.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        newForm.chiffre1.Text = chiffre2b
                        newForm.chiffre2.Text = chiffre1h
                    Else
                        newForm.chiffre1.Text = chiffre1h
                        newForm.chiffre2.Text = chiffre2b
                    End If
                    newForm.signe1.Text = ":"
                End If
                ' The second row needs the left-neighbour match recorded in trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        newForm.chiffre3.Text = chiffre3d
                        newForm.chiffre4.Text = chiffre1g
                        newForm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            newForm.chiffre3.Text = chiffre3d
                            newForm.chiffre4.Text = chiffre1g
                        Else
                            newForm.chiffre3.Text = chiffre1g
                            newForm.chiffre4.Text = chiffre3d
                        End If
                        newForm.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newForm.chiffre3.Text = chiffre3d
                            newForm.chiffre4.Text = chiffre1g
                        Else
                            newForm.chiffre3.Text = chiffre1g
                            newForm.chiffre4.Text = chiffre3d
                        End If
                        newForm.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            newForm.chiffre3.Text = chiffre3d
                            newForm.chiffre4.Text = chiffre1g
                        Else
                            newForm.chiffre3.Text = chiffre1g
                            newForm.chiffre4.Text = chiffre3d
                        End If
                        newForm.signe2.Text = ":"
                    End If
                End If
                ' The third row needs the right-neighbour match recorded in trh3, and it pairs
                ' that neighbour's left number with this piece's right number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        newForm.chiffre5.Text = chiffre4g
                        newForm.chiffre6.Text = chiffre1d
                        newForm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            newForm.chiffre5.Text = chiffre4g
                            newForm.chiffre6.Text = chiffre1d
                        Else
                            newForm.chiffre5.Text = chiffre1d
                            newForm.chiffre6.Text = chiffre4g
                        End If
                        newForm.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newForm.chiffre5.Text = chiffre4g
                            newForm.chiffre6.Text = chiffre1d
                        Else
                            newForm.chiffre5.Text = chiffre1d
                            newForm.chiffre6.Text = chiffre4g
                        End If
                        newForm.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            newForm.chiffre5.Text = chiffre4g
                            newForm.chiffre6.Text = chiffre1d
                        Else
                            newForm.chiffre5.Text = chiffre1d
                            newForm.chiffre6.Text = chiffre4g
                        End If
                        newForm.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" and disabled answer boxes, as in the other attempts.
                If trd3 = 0 Then
                    newForm.chiffre3.Text = "/"
                    newForm.chiffre4.Text = "/"
                    newForm.resultat2.Text = "/"
                    newForm.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    newForm.chiffre5.Text = "/"
                    newForm.chiffre6.Text = "/"
                    newForm.resultat3.Text = "/"
                    newForm.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    newForm.total.Text = "/"
                    newForm.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    newForm.m1.Text = nombrechiffre & " x"
                    newForm.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        newForm.m3.Text = nombrechiffre & " x"
                        newForm.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        newForm.m5.Text = nombrechiffre & " x"
                        newForm.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No anchor matched in any attempt, so the piece goes back to triangle48_1's position.
        ' Rejected or occupied drops have already exited, so this line only covers drops that
        ' found no anchor at all.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_6.Top = triangle48_1.Top
            triangle48_6.Left = triangle48_1.Left
        End If


        ' Each accepted placement adds one to compteurtriangle and shows it in compteur. Every
        ' rejected drop leaves through an earlier Exit Sub, so it never changes the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
