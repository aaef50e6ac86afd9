' Handles the mouse release on the draggable piece triangle8_6 in Panel1. A right click swaps it
' for triangle8_1. Otherwise the handler tries three placements in order: just right of a fixed
' piece (trg1), just left of one (trg2), then just below one (trg3). Each later case runs only
' when no earlier one succeeded, so at most one of these flags ends at 1. Each case finds pieces
' by building names triangleA_B and exchanges data with couleur_triangle and chiffrage through the
' shared fields couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb. A success opens a
' calculseul form with one to three operations chosen by operation and bumps compteurtriangle; any
' rejection puts the piece back at triangle8_1's position and exits.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Any button value other than 2 goes through the whole placement logic, and only button 1 also
    ''' clears _mouseDown. The scans below only look at pieces whose Enabled is False, and a
    ''' successful snap sets triangle8_6.Enabled to False, so Enabled = False is how this code marks
    ''' a piece as fixed on the board.
    ''' </summary>
    Private Sub triangle8_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_6.MouseUpEvent
        ' The right button only swaps which control is visible and leaves before the flags are
        ' reset, so no placement, no form and no counter change happen on a right click.
        If e.button = 2 Then
            triangle8_6.Visible = False
            triangle8_1.Visible = True
            triangle8_1.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are fields shared across calls and tested by every later branch. They
        ' must start at 0 here; a 1 left over from an earlier drop would skip the left and below
        ' cases or open a form for a neighbour that is not there.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the dropped piece's own three values and are always the second operand of a
        ' row. chiffre1g is paired with a neighbour's d value, chiffre1d with a g value, and
        ' chiffre1h with a b value, matching the suffixes used when calling chiffrage below.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 2

        ' First case, where the dropped piece may sit to the right of a fixed piece. The loop
        ' builds the 183 names triangle1_1 through triangle61_5 with odd suffixes only and walks
        ' every control of Panel1 for each name, so names without a matching control are simply
        ' never hit. triangle8_6 itself ends in _6 and can never match these odd-suffix scans.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must already be fixed (disabled), and the drop must be
                        ' higher than socle1.Top minus triangle1_1.Height. For example, with
                        ' socle1.Top 400 and a height of 50, the piece's Top must be below 350 in
                        ' value, or the snap is not tried at all.
                        If ctrl.Enabled = False And triangle8_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle" and
                            ' returns the rest, since 12 is longer than what remains. For
                            ' "triangle12_3" this gives "12_3", so couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The code sets couleur1 just before this call and reads couleur right
                            ' after it, so the call must stay between those two steps.
                            couleur_triangle()
                            ' Snap tolerance is 10 on each axis around the point (ctrl.Left + 30,
                            ' ctrl.Top). For example, a fixed piece at Left 100, Top 200 and a
                            ' drop at Left 135, Top 195 gives 135 - 130 = 5 and 195 - 200 = -5,
                            ' both within range, so the piece snaps.
                            If triangle8_6.Top - ctrl.Top <= 10 And triangle8_6.Top - ctrl.Top >= -10 And triangle8_6.Left - (ctrl.Left + 30) <= 10 And triangle8_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The side facing the dropped piece must have colour 2 or 4.
                                ' Colour 4 appears in every accepted set in this handler (with 1,
                                ' 2 or 3), so a side of colour 4 matches any partner.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is fed the same coul name through chiffre, and for
                                    ' a d name the value is read back from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates: Left 100, Top 200 gives
                                    ' Left 130, Top 200. The neighbour checks that follow compare
                                    ' with strict equality, so they only work after this
                                    ' alignment.
                                    triangle8_6.Top = ctrl.Top
                                    triangle8_6.Left = ctrl.Left + 30
                                    ' Disabling the piece fixes it. It also makes it a candidate
                                    ' in scans triggered by other pieces later.
                                    triangle8_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The colour does not match, so the piece returns to the spot
                                    ' held by triangle8_1. Exiting here skips the counter, and no
                                    ' form is opened.
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-side snap, look for a second fixed piece touching the dropped piece's
        ' other side, exactly 30 further right on the same row. Its g side is compared, and its
        ' value fills the form's second row.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Strict equality is used, with no tolerance: after a snap to Left
                                ' 130, only a fixed piece at Left exactly 160 and the same Top
                                ' counts.
                                If triangle8_6.Left + 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                    ' A g side must be colour 1 or 4, the mirror of the d-side
                                    ' rule above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap must undo the disabling done
                                        ' at the snap, or the returned piece would stay locked and
                                        ' unusable. Position and Enabled are both restored before
                                        ' leaving.
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        triangle8_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check for this case: a fixed piece exactly 53 higher in the same column. Its b
        ' side is paired with chiffre1h in the form's third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact match only. After snapping to Top 200, Left 130, the piece
                                ' must be at Top 147, Left 130.
                                If triangle8_6.Top - 53 = ctrl3.Top And triangle8_6.Left = ctrl3.Left Then
                                    ' A b side must be colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        triangle8_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: if a fixed piece with an even suffix (_2, _4, _6) sits at exactly the
        ' same Top and Left, the drop is undone. This scan runs even when trg1 is still 0, so it
        ' also guards the later cases.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the dropped piece itself. After a snap it is
                            ' disabled and at its own position, so without this test every
                            ' successful snap would be cancelled here.
                            If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then
                                triangle8_6.Enabled = True
                                triangle8_6.Top = triangle8_1.Top
                                triangle8_6.Left = triangle8_1.Left
                                triangle8_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is built only after all three scans and the overlap guard have passed. The
        ' neighbour to the left gives the first row, and the optional right and upper neighbours
        ' give the second and third rows.
        If trg1 = 1 Then
            ' A new calculseul instance is opened for every successful drop, and its labels are
            ' filled after Show.
            Dim calculseul As New calculseul

            calculseul.Show()
            ' operation chooses the sign. Value 1 keeps the neighbour's value first. Values 2 and
            ' 4 put the larger value first according to the > comparison. Value 3 randomises the
            ' order.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" and ":" the larger value is written first, so the row never reads as a
                ' smaller number minus a larger one. For example, chiffre2d 5 and chiffre1g 1
                ' gives "5 - 1", and a tie falls to the Else branch, which shows the same value
                ' twice anyway.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd, which returns values from 0 up to but not including 1, so
                ' Int(2 * Rnd() + 1) is always 1 or 2. For example, Rnd 0.73 gives 2.46, then 2,
                ' so the two operands are swapped.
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


            ' The second row is filled only when a right-hand neighbour was accepted. It pairs
            ' that neighbour's g value with chiffre1d, using the same ordering rules as the first
            ' row.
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
            ' The third row is filled only when an upper neighbour was accepted. It pairs its b
            ' value with chiffre1h.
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
            ' Rows with no neighbour show "/" and their result box is disabled, so only rows with
            ' real operands can be filled in.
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
            ' The total box is only usable when at least one extra row exists. A drop that touches
            ' a single piece has nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a prefix label such as "10 x" for
            ' nombrechiffre 10. Labels m1 and m2 are always set, while m3 to m6 are set only for
            ' rows that exist.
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
        ' Second case, tried only when no right-side snap happened: the dropped piece may sit to
        ' the left of a fixed piece. Tolerance is centred on ctrl.Left - 30, so a fixed piece at
        ' Left 100 accepts drops from Left 60 to 80.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' This time the fixed piece's g side faces the dropped piece, so
                                ' the name ends in g and colours 1 or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle8_6.Top - ctrl.Top <= 10 And triangle8_6.Top - ctrl.Top >= -10 And triangle8_6.Left - (ctrl.Left - 30) <= 10 And triangle8_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_6.Top = ctrl.Top
                                        triangle8_6.Left = ctrl.Left - 30
                                        triangle8_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' reads it back.
                                        gauche = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now on the left, the second neighbour must be exactly 30 further
            ' left, and its d side (colour 2 or 4) is compared. Its value goes to chiffre3d, a
            ' field that the third case also writes.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_6.Left - 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check is the same as in the first case and reuses chiffre4b.
            ' Only one case can succeed per drop, so the shared field is never overwritten within
            ' one event.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle8_6.Top - 53 = ctrl3.Top And triangle8_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, repeated because this case may have moved the piece. Any exact
            ' match with another fixed even-suffix piece sends the piece back and re-enables it.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then
                                    triangle8_6.Enabled = True
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    triangle8_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is built like the first case's, with the pairing mirrored: chiffre2g goes
            ' with chiffre1d in the first row, and chiffre3d goes with chiffre1g in the second
            ' row.
            If trg2 = 1 Then
                Dim calculseul As New calculseul

                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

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

                ' The second row here pairs the far-left neighbour's d value with chiffre1g.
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
                ' The third row is identical to the first case's and pairs the upper neighbour's b
                ' value with chiffre1h.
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
                ' Same rule as in the first case: missing rows show "/" with a disabled result
                ' box, keyed on this case's trd2 and trh2 flags.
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
                ' The prefix labels follow the same rule, keyed on this case's flags so that only
                ' existing rows get a label.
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
        ' Third case, tried only when neither side snap happened: the dropped piece may sit
        ' directly below a fixed piece. Tolerance is centred 53 below the fixed piece's Top. For
        ' example, a fixed piece at Top 200, Left 100 and a drop at Top 258, Left 96 gives 258 -
        ' 200 - 53 = 5 and -4, both within range.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The fixed piece's b side faces the dropped piece, so colours 3
                                ' or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle8_6.Top - ctrl.Top - 53 <= 10 And triangle8_6.Top - ctrl.Top - 53 >= -10 And triangle8_6.Left - ctrl.Left <= 10 And triangle8_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly 53 below, at Top 253 in
                                        ' the example, with Left aligned to the fixed piece.
                                        triangle8_6.Top = ctrl.Top + 53
                                        triangle8_6.Left = ctrl.Left
                                        triangle8_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbours are checked with exact offsets of 30. This left one supplies a d
            ' value to chiffre3d for the second row.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_6.Left - 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Unlike the other cases, the third row here comes from a right-hand neighbour, not an
            ' upper one. Its g side (colour 1 or 4) supplies chiffre4g and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_6.Left + 30 = ctrl3.Left And triangle8_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs again for the below position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then
                                    triangle8_6.Enabled = True
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    triangle8_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The pairing here is chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d. The ordering rules for operation 1 to 4 are the same as in
            ' the other cases.
            If trg3 = 1 Then
                Dim calculseul As New calculseul

                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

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
                ' The third row pairs the right-hand neighbour's g value with chiffre1d, which
                ' differs from the other two cases.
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
                ' Missing rows for this case are blanked with "/" and disabled, keyed on trd3 and
                ' trh3.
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
                ' The prefix labels apply only to existing rows, following the same rule as the
                ' other cases.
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

        ' This point is reached without any snap when nothing was close enough, or when the drop
        ' was not above the socle line. The piece is sent back to triangle8_1's position, and no
        ' form or counter change happens.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_6.Top = triangle8_1.Top
            triangle8_6.Left = triangle8_1.Left
        End If

        ' At most one of the three flags can be 1, so the counter goes up by exactly one for each
        ' accepted drop. Every rejection path has already exited before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
