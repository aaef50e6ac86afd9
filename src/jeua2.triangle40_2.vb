' Handles the release of the dragged triangle piece triangle40_2 on Panel1. A right-click swaps it
' for triangle40_3; any other release tries to snap it next to a fixed piece. If it snaps, the
' handler opens a calculseul form built from the numbers on the sides that touch. Three placement
' modes are tried in order (right of a piece, left of one, below one), and each later mode runs
' only if no earlier one snapped. Fields such as trg1 to trh3, operation, chiffremultiple and
' compteurtriangle carry state between the steps and across calls.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every early exit after the right-click case first moves the piece back to triangle40_1's Top
    ''' and Left, so a rejected drop never opens a form.
    ''' </summary>
    Private Sub triangle40_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_2.MouseUpEvent
        ' Button value 2 is the right button. It hides this piece and shows triangle40_3 on top of
        ' the other controls in its parent. The placement checks below do not run for triangle40_2.
        If e.button = 2 Then
            triangle40_2.Visible = False
            triangle40_3.Visible = True
            triangle40_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only button 1 clears the drag flag, but the placement logic below still runs for any
            ' button other than 2.
            _mouseDown = False
        End If

        '------------ TRIANGLE CENTRE GAUCHE -------------------------- 

        trg1 = 0
        ' All nine flags, including trg1 just above, are cleared on every drop because they live
        ' outside this method and the later branches test them. trg1 to trg3 record which mode
        ' snapped. The trd and trh flags record whether the second and third neighbours matched in
        ' that mode.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers this piece contributes for its own g, d and h sides. Each is
        ' paired with the number read from the touching side of a neighbour.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 8

        ' This scans the odd-suffix names triangle1_1 to triangle61_5, which is 61 × 3 = 183
        ' names. For each name it walks every control in Panel1, so names with no matching control
        ' are simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed. The drop must also
                        ' sit higher than socle1's Top minus one triangle1_1 height, so drops low
                        ' on the panel never snap.
                        If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then 'test pour savoir si cube destination est libre

                            ' Mid from position 9 strips the eight letters of "triangle". For
                            ' example, "triangle12_3" gives "12_3" and the key "coul12_3d". The d
                            ' suffix reads the fixed piece's side that meets this piece's left
                            ' side, since the piece lands 30 pixels to its right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' couleur is read straight after this call, so couleur1 has to be set
                            ' before it.
                            couleur_triangle()

                            ' The snap window is ±10 pixels on both axes around the spot 30 pixels
                            ' right of ctrl, at the same Top. Example: ctrl at Left 100, Top 200
                            ' and a drop at Left 137, Top 195 give offsets 7 and -5, so the piece
                            ' snaps to Left 130, Top 200. A drop at Left 141 is 11 off and is
                            ' ignored.
                            If (triangle40_2.Top - ctrl.Top <= 10 And triangle40_2.Top - ctrl.Top >= -10 And (triangle40_2.Left - (ctrl.Left + 30) <= 10 And triangle40_2.Left - (ctrl.Left + 30) >= -10)) Then

                                ' A d side is accepted only for couleur 2 or 4; any other value
                                ' rejects the whole drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffred is read after chiffrage, which takes its key from
                                    ' chiffre. The value is kept in chiffre2d and paired with
                                    ' chiffre1g in row one of the form.
                                    chiffre2d = chiffred

                                    triangle40_2.Top = ctrl.Top
                                    triangle40_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test the scans apply to other pieces. The loops do not stop
                                    ' after a snap, so any later candidate is compared against the
                                    ' snapped position.
                                    triangle40_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The colour is rejected, so the piece returns to triangle40_1
                                    ' and the handler ends before any form is built.
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        '------------------- triangle droit ----------------------------
        If trg1 = 1 Then
            ' This finds the second neighbour for the right-snap mode. It uses exact equality
            ' rather than a window because the piece now sits on the snapped grid position.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            ' Only fixed (disabled) pieces are considered as neighbours; pieces
                            ' still being moved are ignored.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' The neighbour must sit exactly 30 pixels to the right at the
                                ' same Top. Its g side meets this piece's right side, which
                                ' carries chiffre1d.
                                If (triangle40_2.Left + 30 = ctrl2.Left) And triangle40_2.Top = ctrl2.Top Then
                                    ' If the neighbour's colour fails, the whole placement is
                                    ' undone even though the first side matched. Enabled goes back
                                    ' to True because the snap above had disabled the piece.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' This value is kept for row two of the form, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        triangle40_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If
        '-----------------------------------triangle haut ---------------
        If trg1 = 1 Then
            ' This finds the third neighbour for the right-snap mode: a fixed piece exactly 53
            ' pixels higher at the same Left, read through its b side. The 53-pixel step is the
            ' same vertical offset the below-snap mode uses.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                If triangle40_2.Top - 53 = ctrl3.Top And triangle40_2.Left = ctrl3.Left Then

                                    ' A b side is accepted only for couleur 1 or 4, so couleur 4
                                    ' is the one value every side accepts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' This value is kept for row three, where it is paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        triangle40_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f

        End If
        '------------------------------------triangle 1 23 45 total3 -----------------------------------
        For h = 1 To 61
            ' This overlap check uses the even suffixes 2, 4 and 6, which the odd scans never
            ' visit. If a fixed piece already occupies exactly this Top and Left, the drop is
            ' undone. It runs even when nothing snapped, testing wherever the piece was released.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test keeps the piece from matching itself: after a snap
                            ' triangle40_2 is disabled, has an even suffix and shares its own
                            ' position.
                            If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then

                                triangle40_2.Enabled = True
                                triangle40_2.Top = triangle40_1.Top
                                triangle40_2.Left = triangle40_1.Left
                                triangle40_2.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If
                Next ctrl4

            Next i
        Next h

        '--------------------------------cryl total -----------------------------------------------

        If trg1 = 1 Then
            ' A new calculseul form is created and shown before its fields are filled. Rows one to
            ' three hold the pairs for the first, second and third sides found above.
            Dim cryl As New calculseul

            cryl.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves row one's numbers and sign untouched.
            If operation = 1 Then
                cryl.chiffre1.Text = chiffre2d
                cryl.chiffre2.Text = chiffre1g
                cryl.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the value that compares greater goes first, and on a tie chiffre1g goes
                ' first. Example: chiffre2d 5 and chiffre1g 8 show as 8 then 5.
                If chiffre2d > chiffre1g Then
                    cryl.chiffre1.Text = chiffre2d
                    cryl.chiffre2.Text = chiffre1g
                Else
                    cryl.chiffre1.Text = chiffre1g
                    cryl.chiffre2.Text = chiffre2d
                End If
                cryl.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer every time this branch
                ' runs.
                Randomize()
                ' Rnd is at least 0 and below 1, so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with about equal chance. Example: Rnd 0.7 gives 2.4, then Int gives 2, so
                ' chiffre1g is written first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cryl.chiffre1.Text = chiffre2d
                    cryl.chiffre2.Text = chiffre1g
                Else
                    cryl.chiffre1.Text = chiffre1g
                    cryl.chiffre2.Text = chiffre2d
                End If
                cryl.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction, with the tie going
                ' to chiffre1g.
                If chiffre2d > chiffre1g Then
                    cryl.chiffre1.Text = chiffre2d
                    cryl.chiffre2.Text = chiffre1g
                Else
                    cryl.chiffre1.Text = chiffre1g
                    cryl.chiffre2.Text = chiffre2d
                End If
                cryl.signe1.Text = ":"
            End If

            ' Row two is filled only when the right neighbour matched, pairing chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    cryl.chiffre3.Text = chiffre3g
                    cryl.chiffre4.Text = chiffre1d
                    cryl.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cryl.chiffre3.Text = chiffre3g
                        cryl.chiffre4.Text = chiffre1d
                    Else
                        cryl.chiffre3.Text = chiffre1d
                        cryl.chiffre4.Text = chiffre3g
                    End If
                    cryl.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cryl.chiffre3.Text = chiffre3g
                        cryl.chiffre4.Text = chiffre1d
                    Else
                        cryl.chiffre3.Text = chiffre1d
                        cryl.chiffre4.Text = chiffre3g
                    End If
                    cryl.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cryl.chiffre3.Text = chiffre3g
                        cryl.chiffre4.Text = chiffre1d
                    Else
                        cryl.chiffre3.Text = chiffre1d
                        cryl.chiffre4.Text = chiffre3g
                    End If
                    cryl.signe2.Text = ":"
                End If

            End If

            ' Row three is filled only when the piece above matched, pairing chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    cryl.chiffre5.Text = chiffre4b
                    cryl.chiffre6.Text = chiffre1h
                    cryl.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cryl.chiffre5.Text = chiffre4b
                        cryl.chiffre6.Text = chiffre1h
                    Else
                        cryl.chiffre5.Text = chiffre1h
                        cryl.chiffre6.Text = chiffre4b
                    End If
                    cryl.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cryl.chiffre5.Text = chiffre4b
                        cryl.chiffre6.Text = chiffre1h
                    Else
                        cryl.chiffre5.Text = chiffre1h
                        cryl.chiffre6.Text = chiffre4b
                    End If
                    cryl.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        cryl.chiffre5.Text = chiffre4b
                        cryl.chiffre6.Text = chiffre1h
                    Else
                        cryl.chiffre5.Text = chiffre1h
                        cryl.chiffre6.Text = chiffre4b
                    End If
                    cryl.signe3.Text = ":"
                End If

            End If
            ' An unused row shows "/" in both numbers and in its result. The result box is
            ' disabled, so it takes no input.
            If trd1 = 0 Then
                cryl.chiffre3.Text = "/"
                cryl.chiffre4.Text = "/"
                cryl.resultat2.Text = "/"
                cryl.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cryl.chiffre5.Text = "/"
                cryl.chiffre6.Text = "/"
                cryl.resultat3.Text = "/"
                cryl.resultat3.Enabled = False
            End If

            ' When neither extra neighbour matched, only row one remains, and the total box is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                cryl.total.Text = "/"
                cryl.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used number gets a prefix label; for example,
            ' nombrechiffre 3 gives "3 x". Rows two and three get the prefix only if their
            ' neighbour matched, so blank rows keep their labels.
            If chiffremultiple = 1 Then
                cryl.m1.Text = nombrechiffre & " x"
                cryl.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cryl.m3.Text = nombrechiffre & " x"
                    cryl.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cryl.m5.Text = nombrechiffre & " x"
                    cryl.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' The left-snap mode is tried only when the right-snap mode found nothing. The target spot
        ' is 30 pixels left of a fixed piece, whose g side meets this piece's right side.
        If trg1 = 0 Then

            '--------------triangle gauche  -----------
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then 'test pour savoir si cube destination est libre

                                ' The g key reads the fixed piece's left side, and its number is
                                ' later paired with chiffre1d.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' This uses the same ±10 window, centred on ctrl.Left - 30.
                                ' Example: ctrl at Left 100 gives a target Left of 70, so drops
                                ' with Left from 60 to 80 snap.
                                If (triangle40_2.Top - ctrl.Top <= 10 And triangle40_2.Top - ctrl.Top >= -10 And (triangle40_2.Left - (ctrl.Left - 30) <= 10 And triangle40_2.Left - (ctrl.Left - 30) >= -10)) Then

                                    ' A g side is accepted only for couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle40_2.Top = ctrl.Top
                                        triangle40_2.Left = ctrl.Left - 30
                                        triangle40_2.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            '------------------- triangle droit ------------------------
            If trg2 = 1 Then
                ' In the left-snap mode the second neighbour is the piece exactly 30 pixels to the
                ' left, read through its d side and paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If (triangle40_2.Left - 30 = ctrl2.Left) And triangle40_2.Top = ctrl2.Top Then
                                        ' A d side needs couleur 2 or 4; a failure undoes the
                                        ' placement and re-enables the piece.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If
            '-----------------------------------triangle haut ---------------
            If trg2 = 1 Then
                ' The third neighbour is again the piece 53 pixels above at the same Left, read
                ' through its b side into chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If (triangle40_2.Top - 53 = ctrl3.Top) And triangle40_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3

                    Next g
                Next f

            End If

            ' The overlap check runs again because the left snap may have moved the piece since
            ' the earlier check.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' As before, excluding this piece's own name keeps the check from
                                ' matching the piece against itself once it is disabled.
                                If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                    triangle40_2.Enabled = True
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    triangle40_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            '-----------------------------------------total --------------------------------------------------

            If trg2 = 1 Then
                ' This builds the form for the left-snap mode. Row one pairs chiffre2g with
                ' chiffre1d, row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4b
                ' with chiffre1h.
                Dim cryl As New calculseul

                cryl.Show()

                If operation = 1 Then
                    cryl.chiffre1.Text = chiffre2g
                    cryl.chiffre2.Text = chiffre1d
                    cryl.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the greater value goes first, and on a tie chiffre1d is
                    ' first.
                    If chiffre2g > chiffre1d Then
                        cryl.chiffre1.Text = chiffre2g
                        cryl.chiffre2.Text = chiffre1d
                    Else
                        cryl.chiffre1.Text = chiffre1d
                        cryl.chiffre2.Text = chiffre2g
                    End If
                    cryl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cryl.chiffre1.Text = chiffre2g
                        cryl.chiffre2.Text = chiffre1d
                    Else
                        cryl.chiffre1.Text = chiffre1d
                        cryl.chiffre2.Text = chiffre2g
                    End If
                    cryl.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cryl.chiffre1.Text = chiffre2g
                        cryl.chiffre2.Text = chiffre1d
                    Else
                        cryl.chiffre1.Text = chiffre1d
                        cryl.chiffre2.Text = chiffre2g
                    End If
                    cryl.signe1.Text = ":"
                End If

                ' Row two is filled only if the left neighbour matched in this mode.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cryl.chiffre3.Text = chiffre3d
                        cryl.chiffre4.Text = chiffre1g
                        cryl.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cryl.chiffre3.Text = chiffre3d
                            cryl.chiffre4.Text = chiffre1g
                        Else
                            cryl.chiffre3.Text = chiffre1g
                            cryl.chiffre4.Text = chiffre3d
                        End If
                        cryl.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cryl.chiffre3.Text = chiffre3d
                            cryl.chiffre4.Text = chiffre1g
                        Else
                            cryl.chiffre3.Text = chiffre1g
                            cryl.chiffre4.Text = chiffre3d
                        End If
                        cryl.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cryl.chiffre3.Text = chiffre3d
                            cryl.chiffre4.Text = chiffre1g
                        Else
                            cryl.chiffre3.Text = chiffre1g
                            cryl.chiffre4.Text = chiffre3d
                        End If
                        cryl.signe2.Text = ":"
                    End If

                End If

                ' Row three is filled only if the piece above matched in this mode.
                If trh2 = 1 Then
                    If operation = 1 Then
                        cryl.chiffre5.Text = chiffre4b
                        cryl.chiffre6.Text = chiffre1h
                        cryl.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cryl.chiffre5.Text = chiffre4b
                            cryl.chiffre6.Text = chiffre1h
                        Else
                            cryl.chiffre5.Text = chiffre1h
                            cryl.chiffre6.Text = chiffre4b
                        End If
                        cryl.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cryl.chiffre5.Text = chiffre4b
                            cryl.chiffre6.Text = chiffre1h
                        Else
                            cryl.chiffre5.Text = chiffre1h
                            cryl.chiffre6.Text = chiffre4b
                        End If
                        cryl.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            cryl.chiffre5.Text = chiffre4b
                            cryl.chiffre6.Text = chiffre1h
                        Else
                            cryl.chiffre5.Text = chiffre1h
                            cryl.chiffre6.Text = chiffre4b
                        End If
                        cryl.signe3.Text = ":"
                    End If

                End If
                ' Rows whose neighbour did not match are blanked and disabled, exactly as in the
                ' first mode.
                If trd2 = 0 Then
                    cryl.chiffre3.Text = "/"
                    cryl.chiffre4.Text = "/"
                    cryl.resultat2.Text = "/"
                    cryl.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cryl.chiffre5.Text = "/"
                    cryl.chiffre6.Text = "/"
                    cryl.resultat3.Text = "/"
                    cryl.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    cryl.total.Text = "/"
                    cryl.total.Enabled = False
                End If

                ' The "x" prefixes follow the same rule as in the first mode, driven by trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    cryl.m1.Text = nombrechiffre & " x"
                    cryl.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cryl.m3.Text = nombrechiffre & " x"
                        cryl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cryl.m5.Text = nombrechiffre & " x"
                        cryl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The below-snap mode is tried only when neither side snap matched.
        If trg1 = 0 And trg2 = 0 Then

            'triangle du bas --------------------------
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then 'test pour savoir si cube destination est libre
                                ' The b key reads the bottom side of the fixed piece above, and
                                ' its number is paired with chiffre1h.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The target is 53 pixels below ctrl at the same Left, within ±10.
                                ' Example: ctrl at Top 200 and a drop at Top 258 give 258 - 200 -
                                ' 53 = 5, so the piece snaps to Top 253.
                                If (triangle40_2.Top - ctrl.Top - 53 <= 10 And triangle40_2.Top - ctrl.Top - 53 >= -10 And triangle40_2.Left - ctrl.Left <= 10 And triangle40_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle40_2.Top = ctrl.Top + 53
                                        triangle40_2.Left = ctrl.Left
                                        triangle40_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            '------------------- triangle droit ----------------------------
            If trg3 = 1 Then
                ' The second neighbour here is the piece exactly 30 pixels to the left, read
                ' through its d side into chiffre3d and paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle40_2.Left - 30 = ctrl2.Left) And triangle40_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            '-----------------------------------triangle haut ---------------
            If trg3 = 1 Then
                ' The third neighbour in this mode is the piece exactly 30 pixels to the right,
                ' read through its g side. Its number goes to chiffre4g and is paired with
                ' chiffre1d rather than chiffre1h.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If (triangle40_2.Left + 30 = ctrl3.Left) And triangle40_2.Top = ctrl3.Top Then

                                        ' A g side again requires couleur 3 or 4; a failure resets
                                        ' the piece and re-enables it.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If
            '------------------------------------triangle 1 23 45 total3 -----------------------------------

            For h = 1 To 61
                ' The overlap check is repeated for the position reached by the below snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then

                                    triangle40_2.Enabled = True
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    triangle40_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            '------------------------ total 3 -----------------------------------
            If trg3 = 1 Then
                ' This builds the form for the below-snap mode. Row one pairs chiffre2b with
                ' chiffre1h, row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4g
                ' with chiffre1d.
                Dim cryl As New calculseul

                cryl.Show()

                If operation = 1 Then
                    cryl.chiffre1.Text = chiffre2b
                    cryl.chiffre2.Text = chiffre1h
                    cryl.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        cryl.chiffre1.Text = chiffre2b
                        cryl.chiffre2.Text = chiffre1h
                    Else
                        cryl.chiffre1.Text = chiffre1h
                        cryl.chiffre2.Text = chiffre2b
                    End If
                    cryl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cryl.chiffre1.Text = chiffre2b
                        cryl.chiffre2.Text = chiffre1h
                    Else
                        cryl.chiffre1.Text = chiffre1h
                        cryl.chiffre2.Text = chiffre2b
                    End If
                    cryl.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cryl.chiffre1.Text = chiffre2b
                        cryl.chiffre2.Text = chiffre1h
                    Else
                        cryl.chiffre1.Text = chiffre1h
                        cryl.chiffre2.Text = chiffre2b
                    End If
                    cryl.signe1.Text = ":"
                End If
                ' Row two is filled only if the left neighbour matched in the below-snap mode.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cryl.chiffre3.Text = chiffre3d
                        cryl.chiffre4.Text = chiffre1g
                        cryl.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cryl.chiffre3.Text = chiffre3d
                            cryl.chiffre4.Text = chiffre1g
                        Else
                            cryl.chiffre3.Text = chiffre1g
                            cryl.chiffre4.Text = chiffre3d
                        End If
                        cryl.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cryl.chiffre3.Text = chiffre3d
                            cryl.chiffre4.Text = chiffre1g
                        Else
                            cryl.chiffre3.Text = chiffre1g
                            cryl.chiffre4.Text = chiffre3d
                        End If
                        cryl.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cryl.chiffre3.Text = chiffre3d
                            cryl.chiffre4.Text = chiffre1g
                        Else
                            cryl.chiffre3.Text = chiffre1g
                            cryl.chiffre4.Text = chiffre3d
                        End If
                        cryl.signe2.Text = ":"
                    End If

                End If
                ' Row three is filled only if the right neighbour matched in the below-snap mode.
                If trh3 = 1 Then
                    If operation = 1 Then
                        cryl.chiffre5.Text = chiffre4g
                        cryl.chiffre6.Text = chiffre1d
                        cryl.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cryl.chiffre5.Text = chiffre4g
                            cryl.chiffre6.Text = chiffre1d
                        Else
                            cryl.chiffre5.Text = chiffre1d
                            cryl.chiffre6.Text = chiffre4g
                        End If
                        cryl.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cryl.chiffre5.Text = chiffre4g
                            cryl.chiffre6.Text = chiffre1d
                        Else
                            cryl.chiffre5.Text = chiffre1d
                            cryl.chiffre6.Text = chiffre4g
                        End If
                        cryl.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            cryl.chiffre5.Text = chiffre4g
                            cryl.chiffre6.Text = chiffre1d
                        Else
                            cryl.chiffre5.Text = chiffre1d
                            cryl.chiffre6.Text = chiffre4g
                        End If
                        cryl.signe3.Text = ":"
                    End If

                End If
                ' Blank rows are handled the same way as in the other two modes, driven by trd3
                ' and trh3.
                If trd3 = 0 Then
                    cryl.chiffre3.Text = "/"
                    cryl.chiffre4.Text = "/"
                    cryl.resultat2.Text = "/"
                    cryl.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cryl.chiffre5.Text = "/"
                    cryl.chiffre6.Text = "/"
                    cryl.resultat3.Text = "/"
                    cryl.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cryl.total.Text = "/"
                    cryl.total.Enabled = False
                End If
                ' The prefix labels are driven here by trd3 and trh3.
                If chiffremultiple = 1 Then
                    cryl.m1.Text = nombrechiffre & " x"
                    cryl.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cryl.m3.Text = nombrechiffre & " x"
                        cryl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cryl.m5.Text = nombrechiffre & " x"
                        cryl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No mode snapped, so the piece returns to triangle40_1's Top and Left and no form is
        ' opened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle40_2.Top = triangle40_1.Top
            triangle40_2.Left = triangle40_1.Left

        End If
        ' Only one mode can set its flag per drop, since each later mode requires the earlier
        ' flags to be 0. Each successful drop therefore adds exactly one to compteurtriangle,
        ' which is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
