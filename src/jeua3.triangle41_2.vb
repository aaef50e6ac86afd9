' Handles the mouse-up on the triangle41_2 picture control: a right click swaps it for
' triangle41_3, and any other release tries to snap it against a disabled (already placed)
' triangle on Panel1. Three placements are tried in order: 30 px right of, 30 px left of, then 53
' px below a placed piece. The first that fits is checked for exact neighbours on its other two
' sides, and each touching side must pass a couleur test. Every matched side pairs a number got
' through chiffrage with one of this piece's fixed numbers, and those pairs become exercise rows
' on a new calculseul form. The form uses the shared operation setting, and compteurtriangle
' counts successful placements.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Each placement path first sets couleur1 or chiffre and then calls a helper, so those shared
    ''' fields must be set just before each call. A rejected placement sends triangle41_2 back to
    ''' the position of triangle41_1 and leaves the handler early, without a form and without
    ''' counting.
    ''' </summary>
    Private Sub triangle41_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_2.MouseUpEvent
        ' A right click (button 2) only swaps which variant is visible and returns. No flags are
        ' reset and no snapping or counting happens on this path.
        If (e.button = 2) Then
            triangle41_2.Visible = False
            triangle41_3.Visible = True
            triangle41_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button that is not 2 skips this but
        ' still goes through all the snapping logic below.
        If (e.button = 1) Then
            _mouseDown = False

        End If
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own fixed numbers for its g, d and h sides. Each matched
        ' neighbour number is paired with one of them in the exercise rows below.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 1

        ' Candidate targets are named triangle<a>_<b> with a from 1 to 61 and b only 1, 3 or 5.
        ' Each name is found by scanning every control in Panel1, so an absent name simply matches
        ' nothing.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The drop must also be
                        ' higher than socle1.Top minus one triangle height, otherwise this path is
                        ' skipped entirely.
                        If ctrl.Enabled = False And triangle41_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix. For
                            ' example, triangle7_3 gives couleur1 = "coul7_3d". The branch below
                            ' tests couleur right after couleur_triangle, so couleur1 must be set
                            ' first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop snaps if it is within 10 px of the spot 30 px right of
                            ' ctrl. Example: ctrl at Top 100, Left 200 and a drop at Top 95, Left
                            ' 236 gives differences of -5 and 6, so it snaps.
                            If ((triangle41_2.Top - ctrl.Top) <= 10 And (triangle41_2.Top - ctrl.Top) >= -10 And (triangle41_2.Left - (ctrl.Left + 30)) <= 10 And
                                (triangle41_2.Left - (ctrl.Left + 30)) >= -10) Then
                                ' Only couleur values 1 or 4 are accepted for this side. Any other
                                ' value rejects the whole drop, not just this candidate.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called after chiffre is set, and chiffred is
                                    ' read straight after. So chiffre2d holds the number for this
                                    ' side of the target piece.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece now takes exact coordinates, which the
                                    ' exact-equality neighbour and overlap tests below depend on.
                                    ' The scan keeps running, so later controls are tested against
                                    ' this snapped position.
                                    triangle41_2.Top = ctrl.Top
                                    triangle41_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed in the same way the
                                    ' other placed triangles are recognised.
                                    triangle41_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece returns to triangle41_1's position.
                                    ' Enabled is not changed here, unlike the neighbour rejections
                                    ' below, which set it back to True.
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next

        Next

        ' Neighbours are only looked for after a snap, because they are found by exact offsets
        ' from the snapped coordinates.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 px to the right on the same
                                ' row. This is possible only because every placed piece has exact
                                ' snapped coordinates.
                                If (triangle41_2.Left + 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top) Then
                                    ' The g side of that neighbour accepts couleur 2 or 4. A
                                    ' mismatch undoes the whole placement, even though the first
                                    ' snap succeeded.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g feeds the second exercise row, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection here returns the piece, re-enables it so it
                                        ' can be dragged again, and exits before any form or
                                        ' counter update.
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        triangle41_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If

        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The third neighbour must be placed exactly 53 px above with the
                                ' same Left value. Any couleur from 1 to 4 is accepted on its b
                                ' side.
                                If (triangle41_2.Top - 53 = ctrl3.Top And triangle41_2.Left = ctrl3.Left) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b is paired with chiffre1h in the third exercise
                                        ' row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        triangle41_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If
        ' Overlap check: any disabled control with an even index (2, 4 or 6) at exactly the same
        ' spot cancels the drop. triangle41_2 is excluded by name because it is disabled itself
        ' after snapping and would otherwise match.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The test is exact equality, so it only catches pieces that sit on
                            ' identical coordinates. This check runs whether or not the piece
                            ' snapped on this path.
                            If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                triangle41_2.Enabled = True
                                triangle41_2.Top = triangle41_1.Top
                                triangle41_2.Left = triangle41_1.Left
                                triangle41_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next


        Next
        ' A calculseul form is created and shown for each successful right-side snap. Its text is
        ' filled in after Show, so it is shown before its fields are set.
        If trg1 = 1 Then

            Dim caculseu As New calculseul
            caculseu.Show()
            ' Operation 1 is addition and writes the two numbers in the order found, target side
            ' first.
            If operation = 1 Then
                caculseu.chiffre1.Text = chiffre2d
                caculseu.chiffre2.Text = chiffre1g
                caculseu.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. Example: chiffre2d = 3 and chiffre1g =
                ' 1 gives "3 - 1". If the values are equal, the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    caculseu.chiffre1.Text = chiffre2d
                    caculseu.chiffre2.Text = chiffre1g
                Else
                    caculseu.chiffre1.Text = chiffre1g
                    caculseu.chiffre2.Text = chiffre2d
                End If
                caculseu.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2. This picks at
                ' random which number is written first for multiplication.
                mul = Int((2 - 1 + 1) * Rnd() + 1)

                If mul = 1 Then
                    caculseu.chiffre1.Text = chiffre2d
                    caculseu.chiffre2.Text = chiffre1g
                Else
                    caculseu.chiffre1.Text = chiffre1g
                    caculseu.chiffre2.Text = chiffre2d
                End If
                caculseu.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, in the same way as subtraction, but
                ' with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    caculseu.chiffre1.Text = chiffre2d
                    caculseu.chiffre2.Text = chiffre1g
                Else
                    caculseu.chiffre1.Text = chiffre1g
                    caculseu.chiffre2.Text = chiffre2d
                End If
                caculseu.signe1.Text = ":"

            End If

            ' The second row is filled only when the right-hand neighbour matched. Otherwise it is
            ' blanked out further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    caculseu.chiffre3.Text = chiffre3g
                    caculseu.chiffre4.Text = chiffre1d
                    caculseu.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        caculseu.chiffre3.Text = chiffre3g
                        caculseu.chiffre4.Text = chiffre1d
                    Else
                        caculseu.chiffre3.Text = chiffre1d
                        caculseu.chiffre4.Text = chiffre3g
                    End If
                    caculseu.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        caculseu.chiffre3.Text = chiffre3g
                        caculseu.chiffre4.Text = chiffre1d
                    Else
                        caculseu.chiffre3.Text = chiffre1d
                        caculseu.chiffre4.Text = chiffre3g
                    End If
                    caculseu.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        caculseu.chiffre3.Text = chiffre3g
                        caculseu.chiffre4.Text = chiffre1d
                    Else
                        caculseu.chiffre3.Text = chiffre1d
                        caculseu.chiffre4.Text = chiffre3g
                    End If
                    caculseu.signe2.Text = ":"

                End If
            End If
            ' The third row is filled only when the neighbour above matched, and it pairs
            ' chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    caculseu.chiffre5.Text = chiffre4b
                    caculseu.chiffre6.Text = chiffre1h
                    caculseu.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        caculseu.chiffre5.Text = chiffre4b
                        caculseu.chiffre6.Text = chiffre1h
                    Else
                        caculseu.chiffre5.Text = chiffre1h
                        caculseu.chiffre6.Text = chiffre4b
                    End If
                    caculseu.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        caculseu.chiffre5.Text = chiffre4b
                        caculseu.chiffre6.Text = chiffre1h
                    Else
                        caculseu.chiffre5.Text = chiffre1h
                        caculseu.chiffre6.Text = chiffre4b
                    End If
                    caculseu.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        caculseu.chiffre5.Text = chiffre4b
                        caculseu.chiffre6.Text = chiffre1h
                    Else
                        caculseu.chiffre5.Text = chiffre1h
                        caculseu.chiffre6.Text = chiffre4b
                    End If
                    caculseu.signe3.Text = ":"
                End If
            End If

            ' Unmatched rows show "/" and their answer box is disabled, so only real pairs can be
            ' answered.
            If trd1 = 0 Then
                caculseu.chiffre3.Text = "/"
                caculseu.chiffre4.Text = "/"
                caculseu.resultat2.Text = "/"
                caculseu.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                caculseu.chiffre5.Text = "/"
                caculseu.chiffre6.Text = "/"
                caculseu.resultat3.Text = "/"
                caculseu.resultat3.Enabled = False

            End If
            ' With only the first row present, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                caculseu.total.Text = "/"
                caculseu.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each shown operand gets a "nombrechiffre x" prefix label.
            ' m3 to m6 are set only for rows that were actually filled.
            If chiffremultiple = 1 Then
                caculseu.m1.Text = nombrechiffre & " x"
                caculseu.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    caculseu.m3.Text = nombrechiffre & " x"
                    caculseu.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    caculseu.m5.Text = nombrechiffre & " x"
                    caculseu.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' The left-side path is tried only when the right-side snap did not happen. Everything
        ' down to its form is nested inside this condition.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This mirrors the right-side test, aiming at 30 px left of ctrl.
                                ' Example: ctrl at Left 200 and a drop at Left 165 gives 165 - 170
                                ' = -5, so it snaps to Left 170.
                                If ((triangle41_2.Top - ctrl.Top) <= 10 And (triangle41_2.Top - ctrl.Top) >= -10 And (triangle41_2.Left - (ctrl.Left - 30)) <= 10 And
                                (triangle41_2.Left - (ctrl.Left - 30)) >= -10) Then
                                    ' The target's g side accepts couleur 2 or 4, and its number
                                    ' goes to chiffre2g.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_2.Top = ctrl.Top
                                        triangle41_2.Left = ctrl.Left - 30
                                        triangle41_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never reset by
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The second neighbour must sit exactly 30 px to the left, and
                                    ' its d side must have couleur 1 or 4.
                                    If (triangle41_2.Left - 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' As on the first path, the third neighbour must be exactly 53
                                    ' px above and may have any couleur from 1 to 4.
                                    If (triangle41_2.Top - 53 = ctrl3.Top And triangle41_2.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' This overlap check runs only when trg1 is 0, and whether or not trg2 was set.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                    triangle41_2.Enabled = True
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    triangle41_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next


            Next

            ' Here the pairs are chiffre2g with chiffre1d, chiffre3d with chiffre1g and chiffre4b
            ' with chiffre1h. The ordering rules for each operation match the first path.
            If trg2 = 1 Then

                Dim caculseu As New calculseul
                caculseu.Show()
                If operation = 1 Then
                    caculseu.chiffre1.Text = chiffre2g
                    caculseu.chiffre2.Text = chiffre1d
                    caculseu.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 2 and chiffre1d = 5 is not greater, so
                    ' the row reads "5 - 2".
                    If chiffre2g > chiffre1d Then
                        caculseu.chiffre1.Text = chiffre2g
                        caculseu.chiffre2.Text = chiffre1d
                    Else
                        caculseu.chiffre1.Text = chiffre1d
                        caculseu.chiffre2.Text = chiffre2g
                    End If
                    caculseu.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        caculseu.chiffre1.Text = chiffre2g
                        caculseu.chiffre2.Text = chiffre1d
                    Else
                        caculseu.chiffre1.Text = chiffre1d
                        caculseu.chiffre2.Text = chiffre2g
                    End If
                    caculseu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        caculseu.chiffre1.Text = chiffre2g
                        caculseu.chiffre2.Text = chiffre1d
                    Else
                        caculseu.chiffre1.Text = chiffre1d
                        caculseu.chiffre2.Text = chiffre2g
                    End If
                    caculseu.signe1.Text = ":"

                End If

                ' The second row uses the left neighbour's d number against this piece's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        caculseu.chiffre3.Text = chiffre3d
                        caculseu.chiffre4.Text = chiffre1g
                        caculseu.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            caculseu.chiffre3.Text = chiffre3d
                            caculseu.chiffre4.Text = chiffre1g
                        Else
                            caculseu.chiffre3.Text = chiffre1g
                            caculseu.chiffre4.Text = chiffre3d
                        End If
                        caculseu.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            caculseu.chiffre3.Text = chiffre3d
                            caculseu.chiffre4.Text = chiffre1g
                        Else
                            caculseu.chiffre3.Text = chiffre1g
                            caculseu.chiffre4.Text = chiffre3d
                        End If
                        caculseu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            caculseu.chiffre3.Text = chiffre3d
                            caculseu.chiffre4.Text = chiffre1g
                        Else
                            caculseu.chiffre3.Text = chiffre1g
                            caculseu.chiffre4.Text = chiffre3d
                        End If
                        caculseu.signe2.Text = ":"

                    End If
                End If
                ' The third row is the same upper-neighbour pairing as in the first path.
                If trh2 = 1 Then
                    If operation = 1 Then
                        caculseu.chiffre5.Text = chiffre4b
                        caculseu.chiffre6.Text = chiffre1h
                        caculseu.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            caculseu.chiffre5.Text = chiffre4b
                            caculseu.chiffre6.Text = chiffre1h
                        Else
                            caculseu.chiffre5.Text = chiffre1h
                            caculseu.chiffre6.Text = chiffre4b
                        End If
                        caculseu.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            caculseu.chiffre5.Text = chiffre4b
                            caculseu.chiffre6.Text = chiffre1h
                        Else
                            caculseu.chiffre5.Text = chiffre1h
                            caculseu.chiffre6.Text = chiffre4b
                        End If
                        caculseu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            caculseu.chiffre5.Text = chiffre4b
                            caculseu.chiffre6.Text = chiffre1h
                        Else
                            caculseu.chiffre5.Text = chiffre1h
                            caculseu.chiffre6.Text = chiffre4b
                        End If
                        caculseu.signe3.Text = ":"
                    End If
                End If

                ' Placeholders and disabled boxes mark missing neighbours, in the same way as the
                ' first form.
                If trd2 = 0 Then
                    caculseu.chiffre3.Text = "/"
                    caculseu.chiffre4.Text = "/"
                    caculseu.resultat2.Text = "/"
                    caculseu.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    caculseu.chiffre5.Text = "/"
                    caculseu.chiffre6.Text = "/"
                    caculseu.resultat3.Text = "/"
                    caculseu.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    caculseu.total.Text = "/"
                    caculseu.total.Enabled = False

                End If
                ' Multiplier labels follow the same rule: the first row is always labelled, and
                ' the others only when matched.
                If chiffremultiple = 1 Then
                    caculseu.m1.Text = nombrechiffre & " x"
                    caculseu.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        caculseu.m3.Text = nombrechiffre & " x"
                        caculseu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        caculseu.m5.Text = nombrechiffre & " x"
                        caculseu.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The placement below a piece is tried only when neither side snap happened.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The drop snaps if it is within 10 px of the spot 53 px below
                                ' ctrl. Example: ctrl at Top 200, Left 300 and a drop at Top 258,
                                ' Left 305 gives 5 and 5, so it snaps to Top 253, Left 300.
                                If (triangle41_2.Top - ctrl.Top - 53 <= 10 And triangle41_2.Top - ctrl.Top - 53 >= -10 And triangle41_2.Left - ctrl.Left <= 10 And
                                    triangle41_2.Left - ctrl.Left >= -10) Then
                                    ' The b side accepts couleur 1 to 4, and its number goes to
                                    ' chiffre2b, paired with chiffre1h.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle41_2.Top = ctrl.Top + 53
                                        triangle41_2.Left = ctrl.Left
                                        triangle41_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' On this path the d-side neighbour is looked for exactly 30
                                    ' px to the left, and its number goes to chiffre3d.
                                    If (triangle41_2.Left - 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The g-side neighbour must sit exactly 30 px to the right
                                    ' with couleur 2 or 4, and its number goes to chiffre4g,
                                    ' paired with chiffre1d.
                                    If (triangle41_2.Left + 30 = ctrl3.Left And triangle41_2.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' This overlap check runs only when both earlier paths failed to snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                    triangle41_2.Enabled = True
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    triangle41_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' The form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then

                Dim caculseu As New calculseul
                caculseu.Show()
                If operation = 1 Then
                    caculseu.chiffre1.Text = chiffre2b
                    caculseu.chiffre2.Text = chiffre1h
                    caculseu.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        caculseu.chiffre1.Text = chiffre2b
                        caculseu.chiffre2.Text = chiffre1h
                    Else
                        caculseu.chiffre1.Text = chiffre1h
                        caculseu.chiffre2.Text = chiffre2b
                    End If
                    caculseu.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        caculseu.chiffre1.Text = chiffre2b
                        caculseu.chiffre2.Text = chiffre1h
                    Else
                        caculseu.chiffre1.Text = chiffre1h
                        caculseu.chiffre2.Text = chiffre2b
                    End If
                    caculseu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        caculseu.chiffre1.Text = chiffre2b
                        caculseu.chiffre2.Text = chiffre1h
                    Else
                        caculseu.chiffre1.Text = chiffre1h
                        caculseu.chiffre2.Text = chiffre2b
                    End If
                    caculseu.signe1.Text = ":"

                End If

                ' The second row, from the left neighbour, is filled only when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        caculseu.chiffre3.Text = chiffre3d
                        caculseu.chiffre4.Text = chiffre1g
                        caculseu.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            caculseu.chiffre3.Text = chiffre3d
                            caculseu.chiffre4.Text = chiffre1g
                        Else
                            caculseu.chiffre3.Text = chiffre1g
                            caculseu.chiffre4.Text = chiffre3d
                        End If
                        caculseu.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            caculseu.chiffre3.Text = chiffre3d
                            caculseu.chiffre4.Text = chiffre1g
                        Else
                            caculseu.chiffre3.Text = chiffre1g
                            caculseu.chiffre4.Text = chiffre3d
                        End If
                        caculseu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            caculseu.chiffre3.Text = chiffre3d
                            caculseu.chiffre4.Text = chiffre1g
                        Else
                            caculseu.chiffre3.Text = chiffre1g
                            caculseu.chiffre4.Text = chiffre3d
                        End If
                        caculseu.signe2.Text = ":"

                    End If
                End If
                ' The third row uses the right neighbour's g number. Subtraction and division
                ' again put the larger value first.
                If trh3 = 1 Then
                    If operation = 1 Then
                        caculseu.chiffre5.Text = chiffre4g
                        caculseu.chiffre6.Text = chiffre1d
                        caculseu.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            caculseu.chiffre5.Text = chiffre4g
                            caculseu.chiffre6.Text = chiffre1d
                        Else
                            caculseu.chiffre5.Text = chiffre1d
                            caculseu.chiffre6.Text = chiffre4g
                        End If
                        caculseu.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            caculseu.chiffre5.Text = chiffre4g
                            caculseu.chiffre6.Text = chiffre1d
                        Else
                            caculseu.chiffre5.Text = chiffre1d
                            caculseu.chiffre6.Text = chiffre4g
                        End If
                        caculseu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            caculseu.chiffre5.Text = chiffre4g
                            caculseu.chiffre6.Text = chiffre1d
                        Else
                            caculseu.chiffre5.Text = chiffre1d
                            caculseu.chiffre6.Text = chiffre4g
                        End If
                        caculseu.signe3.Text = ":"
                    End If
                End If

                ' Missing neighbours on this path are blanked in the same way as on the other two.
                If trd3 = 0 Then
                    caculseu.chiffre3.Text = "/"
                    caculseu.chiffre4.Text = "/"
                    caculseu.resultat2.Text = "/"
                    caculseu.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    caculseu.chiffre5.Text = "/"
                    caculseu.chiffre6.Text = "/"
                    caculseu.resultat3.Text = "/"
                    caculseu.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    caculseu.total.Text = "/"
                    caculseu.total.Enabled = False

                End If
                ' Multiplier prefixes are written for the first row and for each matched neighbour
                ' row.
                If chiffremultiple = 1 Then
                    caculseu.m1.Text = nombrechiffre & " x"
                    caculseu.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        caculseu.m3.Text = nombrechiffre & " x"
                        caculseu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        caculseu.m5.Text = nombrechiffre & " x"
                        caculseu.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' If no path snapped and nothing exited early, the piece is sent back to triangle41_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_2.Top = triangle41_1.Top
            triangle41_2.Left = triangle41_1.Left
        End If
        ' Only a successful snap reaches this point with a flag set, because every rejection exits
        ' earlier. So compteurtriangle counts placed pieces and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
