' Handles the release of a draggable triangle piece. When it is dropped near a triangle already
' fixed on the panel (fixed ones are disabled), it snaps into the slot beside or under that
' triangle and is checked against every other neighbour it now touches. A calculseul form then
' opens with one arithmetic row per touching pair. Three placement phases run in order: to the
' right of, to the left of, then below a fixed triangle, and a later phase runs only if no earlier
' one placed the piece. Neighbour colour codes and numbers come from couleur_triangle and
' chiffrage through shared fields, so each input must be assigned before its call. A rejected
' contact or overlap sends the piece back to the position of triangle60_1 and ends the handler,
' while a successful placement raises the counter shown in compteur.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs once per button release on triangle60_2; e.button carries the released button, compared
    ''' below as 1 (left) and 2 (right).
    ''' </summary>
    Private Sub triangle60_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_2.MouseUpEvent

        ' The right button swaps in triangle60_3 in place of triangle60_2. The placement checks
        ' below do not run on triangle60_2.
        If e.button = 2 Then

            triangle60_2.Visible = False
            triangle60_3.Visible = True
            triangle60_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a release with any other button except the right
        ' one still goes through every placement check below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags start at zero on every release so values from an earlier drop cannot open rows
        ' on the form; trgN means phase N placed the piece, and trdN and trhN mean that phase also
        ' found its second and third neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' The piece's own three numbers: chiffre1g is paired with a neighbour lying 30 px to its
        ' left, chiffre1d with one 30 px to its right, and chiffre1h with one 53 px above it, as
        ' the pairings in the form-filling blocks show.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1h = 2


        ' Phase 1 looks for a fixed triangle whose right side the piece was dropped against; only
        ' names with an odd second index (1, 3, 5) are tried, 61 × 3 = 183 names, and each name
        ' walks every control of Panel1.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' Builds names such as "triangle12_3", with a from 1 to 61 and b from 1 to 5.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already fixed; the height test only allows
                        ' a snap while the piece's top is more than one triangle height above the
                        ' top of socle1.
                        If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the 8 letters of "triangle", and a length
                            ' of 12 just takes the rest of the name, so "triangle12_3" gives
                            ' "coul12_3d"; the trailing letter selects which side of the neighbour
                            ' is queried.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is the input of this call and couleur is read right after
                            ' it, so the two assignments must stay in this order.
                            Call couleur_triangle()

                            ' Tolerance test of ±10 px against the slot 30 px right of ctrl: with
                            ' ctrl at Left 200, Top 100, a drop at Left 236, Top 95 gives 236 −
                            ' 230 = 6 and 95 − 100 = −5, so it snaps.
                            If triangle60_2.Top - ctrl.Top <= 10 And triangle60_2.Top - ctrl.Top >= -10 And (triangle60_2.Left - (ctrl.Left + 30) <= 10 And triangle60_2.Left - (ctrl.Left + 30) >= -10) Then

                                ' For this side only colour codes 2 and 4 are accepted; the
                                ' matching left-side test further down accepts 3 and 4, so code 4
                                ' fits on both sides.
                                If couleur = 2 Or couleur = 4 Then
                                    ' Same naming as couleur1; chiffrage leaves the neighbour's
                                    ' right-side number in chiffred, which is copied before the
                                    ' next chiffrage call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact slot is required because the neighbour
                                    ' and overlap searches below compare positions with "=" and no
                                    ' tolerance.
                                    triangle60_2.Top = ctrl.Top
                                    triangle60_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as fixed like the others, which is
                                    ' why the overlap search below must skip its own name.
                                    triangle60_2.Enabled = False
                                    ' The loops keep running after a snap, so the piece's new
                                    ' exact position is what any later name in this loop is
                                    ' compared against.
                                    trg1 = 1
                                Else
                                    ' A wrong colour on the first contact returns the piece to
                                    ' triangle60_1's position and ends the handler before the
                                    ' counter or any form is touched.
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' Second neighbour of phase 1: a fixed triangle exactly 30 px to the right of the snapped
        ' piece, whose left side ("g") must match.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                If triangle60_2.Left + 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then

                                    ' The left side accepts codes 3 and 4, mirroring the 2 or 4
                                    ' test used for right sides.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is later paired with the piece's chiffre1d in
                                        ' the second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching second neighbour undoes the snap: the
                                        ' piece goes home and is enabled again, and the exit skips
                                        ' the form and the counter even though trg1 is still 1.
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        triangle60_2.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Third neighbour of phase 1: a fixed triangle exactly 53 px above the piece at the same
        ' Left, whose bottom side ("b") is queried.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                If triangle60_2.Top - 53 = ctrl3.Top And triangle60_2.Left = ctrl3.Left Then

                                    ' Any code from 1 to 4 is accepted on a bottom side; any other
                                    ' value returned by couleur_triangle rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b is paired with chiffre1h in the third row of
                                        ' the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        triangle60_2.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check against triangles with an even second index (2, 4, 6): if one of them is
        ' fixed at exactly the piece's position, the piece cannot stay there.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle60_2 has even index 2 and is itself disabled once snapped,
                            ' so without the name test it would always collide with itself and
                            ' never be placed.
                            If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                triangle60_2.Enabled = True
                                triangle60_2.Top = triangle60_1.Top
                                triangle60_2.Left = triangle60_1.Left
                                triangle60_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Only reached when phase 1 placed the piece and no neighbour or overlap check rejected
        ' it; a new calculseul window is opened on every successful drop.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()


            ' Addition writes the neighbour's number first and the piece's number second, e.g.
            ' chiffre2d = 3 gives "3 + 5".
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the larger number first: chiffre2d = 3 against
                ' chiffre1g = 5 shows "5 − 3"; on equal values the Else branch puts the piece's
                ' number first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int yields 1 or 2, picking the order of the two factors at random.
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

            ' Second row, filled only when the right-hand neighbour was found; it pairs chiffre3g
            ' with the piece's chiffre1d under the same ordering rules as the first row.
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

            ' Third row, filled only when the neighbour above was found; it pairs chiffre4b with
            ' chiffre1h.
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

            ' A row with no neighbour is filled with "/" and its result box is disabled so it
            ' cannot be answered.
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

            ' total is disabled only when neither extra row exists, leaving a single operation on
            ' the form.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active number gets a "nombrechiffre x" label; m1 and
            ' m2 are always set, the others only for rows that exist.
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


        ' Phase 2 runs only if phase 1 placed nothing: the piece is tried in the slot 30 px to the
        ' left of a fixed triangle, so that triangle's left side ("g") is queried.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' With ctrl at Left 200, the target slot is Left 170; a drop at
                                ' Left 165, Top 108 against ctrl Top 100 gives −5 and 8, within
                                ' the ±10 px tolerance.
                                If triangle60_2.Top - ctrl.Top <= 10 And triangle60_2.Top - ctrl.Top >= -10 And triangle60_2.Left - (ctrl.Left - 30) <= 10 And triangle60_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Left sides accept codes 3 and 4, as in phase 1's second
                                    ' neighbour test.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_2.Top = ctrl.Top
                                        triangle60_2.Left = ctrl.Left - 30
                                        triangle60_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this phase's snap and is not
                                        ' reset at the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Second neighbour of phase 2: a triangle exactly 30 px left of the piece, i.e. 60 px
            ' left of the first contact, whose right side ("d") must give code 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle60_2.Left - 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d is paired with chiffre1g in the second
                                            ' row.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch here undoes the phase 2 snap in the same
                                            ' way as in phase 1, leaving the piece enabled at
                                            ' triangle60_1's position.
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Third neighbour of phase 2: the triangle 53 px above at the same Left, queried on
            ' its bottom side, with the same 1 to 4 acceptance as in phase 1.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle60_2.Top - 53 = ctrl3.Top And triangle60_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap rule as in phase 1, now applied to the phase 2 position; the own-name
            ' exclusion is needed for the same reason.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                    triangle60_2.Enabled = True
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    triangle60_2.Enabled = True
                                    Exit Sub

                                End If
                            End If


                        End If
                    Next

                Next
            Next

            ' Form for phase 2; the first row pairs the contacted triangle's left-side number
            ' chiffre2g with the piece's right-side number chiffre1d.
            If trg2 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 and chiffre1d = 7 gives "9 − 7"; with chiffre2g = 4
                    ' it becomes "7 − 4".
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

                ' Second row pairs the far-left neighbour's chiffre3d with the piece's chiffre1g.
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

                ' Third row is the same pairing as in phase 1: the bottom number above, chiffre4b,
                ' with chiffre1h.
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

                ' The same "/" and disabling rules as phase 1, keyed on trd2 and trh2.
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

                ' The multiplier labels follow phase 2's own row flags, trd2 and trh2.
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

        ' Phase 3 runs only when neither side placement happened: the piece is tried directly
        ' under a fixed triangle, whose bottom side ("b") is queried.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' The same height guard as the other phases applies to the first
                            ' contact only; the follow-up searches have no such guard.
                            If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' Vertical target is ctrl.Top + 53: with ctrl at Top 100 and Left
                                ' 200, a drop at Top 160, Left 195 gives 160 − 100 − 53 = 7 and
                                ' −5, so it snaps to Top 153, Left 200.
                                If triangle60_2.Top - ctrl.Top - 53 <= 10 And triangle60_2.Top - ctrl.Top - 53 >= -10 And (triangle60_2.Left - ctrl.Left <= 10 And triangle60_2.Left - ctrl.Left >= -10) Then
                                    ' As with the other bottom-side tests, any code from 1 to 4 is
                                    ' accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre2b is paired with the piece's chiffre1h, since
                                        ' the contact is on the piece's upper side.
                                        chiffre2b = chiffreb
                                        triangle60_2.Top = ctrl.Top + 53
                                        triangle60_2.Left = ctrl.Left
                                        triangle60_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Second neighbour of phase 3: a triangle exactly 30 px to the left of the piece,
            ' whose right side ("d") must give 2 or 4; its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle60_2.Left - 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' In this phase the third row holds the right-hand neighbour, not one above: the
            ' triangle exactly 30 px to the right is checked on its left side ("g").
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle60_2.Left + 30 = ctrl3.Left And triangle60_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' chiffre4g is paired with the piece's chiffre1d in
                                            ' the third row.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' Any mismatching side neighbour sends the piece home
                                            ' re-enabled and ends the handler, so a partial
                                            ' placement is never left on the panel.
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check for the phase 3 position, with the same own-name exclusion.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                    triangle60_2.Enabled = True
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    triangle60_2.Enabled = True
                                    Exit Sub

                                End If
                            End If


                        End If
                    Next

                Next
            Next

            ' Form for phase 3; unlike the other phases, its first row uses the upper contact,
            ' pairing chiffre2b with chiffre1h.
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

                ' Second row: left neighbour's chiffre3d against the piece's chiffre1g.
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

                ' Third row: right neighbour's chiffre4g against the piece's chiffre1d, the only
                ' place chiffre4g is shown.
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

                ' The "/" and disabling rules again, keyed on trd3 and trh3.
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

                ' Multiplier labels for phase 3, following trd3 and trh3.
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

        ' No phase found a close enough fixed triangle, so the piece returns to triangle60_1's
        ' position; rejected drops never get here because they have already exited.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_2.Top = triangle60_1.Top
            triangle60_2.Left = triangle60_1.Left
        End If


        ' Each successful placement adds exactly one to compteurtriangle, and the new count is
        ' written into compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
