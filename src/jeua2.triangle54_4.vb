' Handles the mouse release on the draggable piece triangle54_4. A right release swaps it for
' triangle54_5; otherwise the handler tries to snap it beside a piece already placed (disabled) in
' Panel1. Three placements are tried in turn, each only if the earlier ones failed: to the right
' of an odd-numbered piece, to its left, or 53 pixels below it. After a snap, the piece's other
' two sides are checked against exact neighbours, and an overlap with a disabled even-numbered
' piece is rejected. Each accepted contact reads a side value through couleur_triangle and
' chiffrage, and those values are paired with this piece's own fixed numbers on a new calculseul
' form. Any rejection sends the piece back to triangle54_1's position, and a successful snap adds
' one to compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle54_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_4.MouseUpEvent
        ' The snapping below does not run after a right release.
        If e.button = 2 Then
            ' The piece is swapped for triangle54_5 instead of being snapped. BringToFront puts
            ' the shown piece on top of the z-order so it is not hidden behind its neighbours in
            ' the panel.
            triangle54_4.Visible = False
            triangle54_5.Visible = True
            triangle54_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release of any button other than the right one
        ' still goes through the snapping below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine contact flags are cleared on every release so that a snap from an earlier
        ' release does not carry into this one. The suffixes 1, 2 and 3 belong to the first,
        ' second and third placement tried below; g marks the snap itself, d the extra horizontal
        ' contact and h the extra vertical contact.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers, reset to 3, 2 and 9 on each release. chiffre1g is
        ' paired with a neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1h
        ' with a neighbour's b value.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 9

        ' First placement. The names triangle1_1 to triangle61_5 are scanned with odd second
        ' numbers only (1, 3, 5), which gives 183 names. For each name the whole of
        ' Panel1.Controls is walked to find the control with that name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' With a = 12 and b = 3, this builds "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls are candidates, since this handler disables a
                        ' piece when it snaps. This piece must also sit higher than socle1's Top
                        ' minus triangle1_1's Height; below that line, no snap is tried.
                        If ctrl.Enabled = False And triangle54_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' "triangle" has eight letters, so Mid from position 9 keeps only the
                            ' numbers: "triangle12_3" gives "coul12_3d". couleur1 is set before
                            ' couleur_triangle is called and couleur is tested after it, so the
                            ' call must stay between the two.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece must be within 10 pixels of the neighbour vertically, and
                            ' within 10 pixels of a spot 30 pixels right of the neighbour
                            ' horizontally. Example: neighbour at Top 100, Left 200 and piece at
                            ' Top 106, Left 223 give gaps of 6 and -7, so the piece snaps to Top
                            ' 100, Left 230.
                            If (triangle54_4.Top - ctrl.Top) <= 10 And (triangle54_4.Top - (ctrl.Top)) >= -10 And ((triangle54_4.Left) - (ctrl.Left + 30)) <= 10 And ((triangle54_4.Left) - (ctrl.Left + 30)) >= -10 Then
                                ' Only side values 3 or 4 accept this contact. Any other value
                                ' from a nearby neighbour ends the handler at once, even if a
                                ' later control in the scan would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same side as couleur1. chiffrage is called
                                    ' before chiffred is read, and the value is kept in chiffre2d
                                    ' for the first row of the calculseul form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle54_4.Top = ctrl.Top
                                    triangle54_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, using the same test
                                    ' the scans here use to recognise neighbours. The scan does
                                    ' not stop after a snap: the remaining controls are still
                                    ' compared against the piece's new position.
                                    triangle54_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The rejected piece goes back to triangle54_1's position, and
                                    ' nothing below runs. No form opens and the counter is
                                    ' unchanged.
                                    triangle54_4.Top = triangle54_1.Top
                                    triangle54_4.Left = triangle54_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, look for a disabled odd-numbered piece exactly 30 pixels to its
        ' right at the same Top. The right-hand neighbour is read on its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This test uses exact equality, not the ±10 window. The piece was
                                ' just moved onto a neighbour's coordinates, so only a piece on
                                ' the same grid matches.
                                If (triangle54_4.Left + 30) = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then
                                    ' Values 1 to 4 are all accepted. Any other value returns the
                                    ' piece, re-enables it so later scans no longer count it as
                                    ' placed, and ends the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the form, and trd1
                                        ' switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle54_4.Top = triangle54_1.Top
                                        triangle54_4.Left = triangle54_1.Left
                                        triangle54_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next, look for a disabled odd-numbered piece exactly 53 pixels above at the same Left,
        ' read on its b side. Example: with this piece at Top 153, a neighbour at Top 100 matches.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle54_4.Top - 53) = ctrl3.Top And triangle54_4.Left = ctrl3.Left Then

                                    ' Only 1 or 4 accept. chiffre4b is also written by the second
                                    ' placement, but only one placement can reach its form on a
                                    ' given release, because each later placement runs only when
                                    ' the earlier flags are 0.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle54_4.Top = triangle54_1.Top
                                        triangle54_4.Left = triangle54_1.Left
                                        triangle54_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over the even-numbered names triangle1_2 to triangle61_6 (2, 4, 6). A
        ' disabled one at exactly this piece's Top and Left means the spot is taken. The name test
        ' skips this piece itself, which fits the even pattern. The check runs whether or not the
        ' first placement snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle54_4" Then
                                ' When the spot is taken, the piece is re-enabled, sent back to
                                ' triangle54_1's position, and the handler ends before any form is
                                ' built.
                                triangle54_4.Enabled = True
                                triangle54_4.Top = triangle54_1.Top
                                triangle54_4.Left = triangle54_1.Left
                                triangle54_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' A snap in the first placement opens a new calculseul form and fills it. The form is
        ' shown before its labels are set, so the fill happens on a visible form.
        If trg1 = 1 Then
            Dim calculseul As New calculseul()
            calculseul.Show()
            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". For
            ' "+" the neighbour's value always goes first. Any other operation value leaves the
            ' first row's labels as the form had them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first. With chiffre2d = 2 and chiffre1g = 3, the
                ' row shows 3 - 2. The comparison is strict, so on equal values the else branch
                ' puts chiffre1g first, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds the generator from the system timer, and Rnd is below 1, so
                ' Int(2 * Rnd() + 1) is 1 or 2. Rnd 0.3 gives 1.6, so 1, and the neighbour goes
                ' first. Rnd 0.7 gives 2.4, so 2, and chiffre1g goes first.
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
                ' For ":" the same larger-first rule as for "-" applies.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's chiffre3g with chiffre1d, under the
            ' same sign and ordering rules as the first row.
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
            ' The third row pairs the neighbour above, chiffre4b, with chiffre1h, under the same
            ' rules.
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

            ' Rows with no contact are filled with "/", and their answer box, resultat2 or
            ' resultat3, is disabled so it cannot be used.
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

            ' total is disabled only when both extra rows are empty, that is, when the snap was
            ' the only contact. With two or three rows filled, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each used number gets the prefix nombrechiffre & " x";
            ' nombrechiffre = 4 shows "4 x". m1 and m2 are always set for the first row, while m3
            ' to m6 are set only for rows that have a contact.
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


        ' Second placement, tried only when the first did not snap. The piece goes 30 pixels left
        ' of an odd-numbered piece, and that neighbour is read on its g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 window is now centred 30 pixels left of the neighbour.
                                ' Example: neighbour at Top 100, Left 200 and piece at Top 95,
                                ' Left 178 give gaps of -5 and 8, so the piece snaps to Top 100,
                                ' Left 170.
                                If (triangle54_4.Top - ctrl.Top) <= 10 And (triangle54_4.Top - (ctrl.Top)) >= -10 And ((triangle54_4.Left) - (ctrl.Left - 30)) <= 10 And ((triangle54_4.Left) - (ctrl.Left - 30)) >= -10 Then
                                    ' Any of 1 to 4 accepts, and the value goes to chiffre2g.
                                    ' gauche is set to 1 only by this placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_4.Top = ctrl.Top
                                        triangle54_4.Left = ctrl.Left - 30
                                        triangle54_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle54_4.Top = triangle54_1.Top
                                        triangle54_4.Left = triangle54_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Placed on the left, the piece's other horizontal contact is a disabled odd-numbered
            ' piece exactly 30 pixels to its left, read on its d side. Only values 3 or 4 accept,
            ' and the value goes in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact test: with the piece at Left 170, a neighbour at Left
                                    ' 140 and the same Top matches.
                                    If (triangle54_4.Left - 30) = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle54_4.Top = triangle54_1.Top
                                            triangle54_4.Left = triangle54_1.Left
                                            triangle54_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour above is tested exactly as in the first placement: exactly 53 pixels
            ' up at the same Left, b side, values 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle54_4.Top - 53) = ctrl3.Top And triangle54_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle54_4.Top = triangle54_1.Top
                                            triangle54_4.Left = triangle54_1.Left
                                            triangle54_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap check against disabled even-numbered pieces, now at the second
            ' placement's position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle54_4" Then
                                    triangle54_4.Enabled = True
                                    triangle54_4.Top = triangle54_1.Top
                                    triangle54_4.Left = triangle54_1.Left
                                    triangle54_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second placement. The first row pairs chiffre2g with chiffre1d, the
            ' second pairs chiffre3d with chiffre1g, and the third pairs chiffre4b with chiffre1h.
            ' The sign, ordering and random-order rules are the same as for the first placement.
            If trg2 = 1 Then
                Dim calculseul As New calculseul()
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

                ' Rows with no contact are marked with "/" and disabled, just as for the first
                ' placement.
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


                ' The nombrechiffre prefix is applied to the first row, and to each extra row only
                ' if it has a contact.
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

        ' Third placement, tried only when neither side snap happened. The piece goes 53 pixels
        ' below an odd-numbered piece, which is read on its b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical gap is measured from a spot 53 pixels below the
                                ' neighbour, and the horizontal gap from the neighbour's Left.
                                ' Example: neighbour at Top 100, Left 200 and piece at Top 160,
                                ' Left 195 give gaps of 7 and -5, so the piece snaps to Top 153,
                                ' Left 200.
                                If (triangle54_4.Top - ctrl.Top - 53) <= 10 And (triangle54_4.Top - (ctrl.Top) - 53) >= -10 And ((triangle54_4.Left) - (ctrl.Left)) <= 10 And ((triangle54_4.Left) - (ctrl.Left)) >= -10 Then
                                    ' Only 1 or 4 accept, and the value goes to chiffre2b. Any
                                    ' other value returns the piece and ends the handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle54_4.Top = ctrl.Top + 53
                                        triangle54_4.Left = ctrl.Left
                                        triangle54_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_4.Top = triangle54_1.Top
                                        triangle54_4.Left = triangle54_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below its neighbour, the piece's left-hand contact is a disabled odd-numbered piece
            ' exactly 30 pixels to its left, on its d side. Only values 3 or 4 accept, and the
            ' value is stored in chiffre3d for the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle54_4.Left - 30) = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_4.Top = triangle54_1.Top
                                            triangle54_4.Left = triangle54_1.Left
                                            triangle54_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand contact is exactly 30 pixels to the right, on its g side. Any of 1 to
            ' 4 accepts, and the value is stored in chiffre4g for the third row. This placement
            ' has no separate check of a piece above, since the snap itself is that contact.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle54_4.Left + 30) = ctrl3.Left And triangle54_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle54_4.Top = triangle54_1.Top
                                            triangle54_4.Left = triangle54_1.Left
                                            triangle54_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check runs once more, at the third placement's position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle54_4" Then
                                    triangle54_4.Enabled = True
                                    triangle54_4.Top = triangle54_1.Top
                                    triangle54_4.Left = triangle54_1.Left
                                    triangle54_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Here the first row pairs chiffre2b with chiffre1h, the second pairs chiffre3d with
            ' chiffre1g, and the third pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul()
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

                ' Rows with no contact are marked with "/" and disabled, as in the other
                ' placements.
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

                ' The nombrechiffre prefix is applied under the same rules as in the other two
                ' placements.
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


        ' No placement snapped, so the piece returns to triangle54_1's position. A drop below the
        ' socle1 line cannot snap in any placement, so it comes back here unless the overlap check
        ' has already returned it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_4.Top = triangle54_1.Top
            triangle54_4.Left = triangle54_1.Left
        End If
        ' A successful release adds one to compteurtriangle, whichever placement snapped, and
        ' shows the count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
