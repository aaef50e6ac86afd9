' Handles the drop of one triangular puzzle piece on a board panel. It snaps the piece next to a
' piece already placed when their facing edge codes fit, checks the piece's other two sides
' against placed pieces touching them, and opens a calculation window with one exercise per
' matched side. Three attachment modes are tried in order: right of a target, left of a target,
' then below a target. Each later mode runs only when the earlier ones snapped nothing, and each
' follows the same steps: snap, check the second side, check the third side, reject overlaps, fill
' a calculseul form. Results of couleur_triangle and chiffrage are read from shared fields right
' after couleur1 or chiffre is set, and a disabled piece counts as placed for every search here.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Called when a mouse button is released over this piece. Any button value other than 2 runs
    ''' the placement code below, but only value 1 clears _mouseDown.
    ''' </summary>
    Private Sub triangle13_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_6.MouseUpEvent
        ' The right button swaps this piece for triangle13_1. The placement code below does not run
        ' after the swap.
        If e.button = 2 Then
            triangle13_6.Visible = False
            triangle13_1.Visible = True
            ' Bringing the other piece to the front keeps it drawn above any control it overlaps
            ' in the panel.
            triangle13_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are cleared on each drop so values left from an earlier drop cannot
        ' switch on form fields now. trg1, trg2 and trg3 record which attachment mode snapped; the
        ' matching trd and trh flags record its second and third sides.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge values of this piece. They are paired below with the value a neighbour shows
        ' toward this piece's left side (chiffre1g), right side (chiffre1d) and upper side
        ' (chiffre1h).
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 9

        ' First mode: attach this piece to the right of a placed piece. Only suffixes _1, _3 and
        ' _5 are built, so this piece (_6) is not a candidate here. Each pass builds 183 names (61
        ' × 3) and scans every control in Panel1 for each name.
        For a = 1 To 61
            For b = 1 To 5 Step (2)
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A candidate must already be placed (disabled). The drop must also sit higher
                    ' than socle1's top by more than one piece height, so a drop lower than that
                    ' never snaps in this mode.
                    If ctrl.Name = triangle AndAlso ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 skips the eight letters of "triangle", so
                        ' "triangle13_1" gives the key "coul13_1d". The key is left in couleur1
                        ' before couleur_triangle is called, and the code then reads couleur.
                        couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                        couleur_triangle()
                        ' Snap window: within 10 pixels, inclusive, of the spot 30 pixels right of
                        ' the candidate at its height. Example: candidate at Left 100, Top 200 and
                        ' a drop at Left 135, Top 195 give 135 − 130 = 5 and 195 − 200 = −5, so
                        ' the piece snaps to Left 130, Top 200.
                        If triangle13_6.Top - ctrl.Top <= 10 And triangle13_6.Top - ctrl.Top >= -10 And triangle13_6.Left - (ctrl.Left + 30) <= 10 And triangle13_6.Left - (ctrl.Left + 30) >= -10 Then
                            ' Codes 1 and 4 accept this side. Any other code on a piece inside the
                            ' snap window rejects the drop at once, before later candidates are
                            ' tried.
                            If couleur = 1 Or couleur = 4 Then
                                chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                chiffrage()
                                ' chiffrage is called with the key in chiffre and its result read
                                ' from chiffred. That value faces this piece's left side and is
                                ' paired with chiffre1g.
                                chiffre2d = chiffred
                                triangle13_6.Top = ctrl.Top
                                triangle13_6.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed; every search in this method
                                ' looks only at disabled controls.
                                triangle13_6.Enabled = False
                                ' The scan goes on after a snap, so later controls in the loop are
                                ' still tested against the new position.
                                trg1 = 1
                            Else
                                ' Rejected: the piece goes back to triangle13_1's spot, and
                                ' nothing more is checked or counted.
                                triangle13_6.Top = triangle13_1.Top
                                triangle13_6.Left = triangle13_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' Second side of the first mode: a placed piece exactly 30 pixels to the right at the same
        ' Top must give code 2 or 4 for its "g" key. Exact equality is enough here because both
        ' positions come from snapping.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step (2)
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 AndAlso ctrl2.Enabled = False Then
                            couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                            couleur_triangle()
                            If triangle13_6.Left + 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                    chiffrage()
                                    ' The right neighbour's value, later paired with chiffre1d in
                                    ' the second exercise.
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    ' A mismatch undoes the snap: the piece returns to
                                    ' triangle13_1's spot and is re-enabled, removing the placed
                                    ' mark set during the snap, and no form opens.
                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    triangle13_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Third side: a placed piece exactly 53 pixels higher at the same Left must give code 3 or
        ' 4 for its "b" key. Its value goes to chiffre4b and is paired later with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step (2)
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 AndAlso ctrl3.Enabled = False Then
                            couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                            couleur_triangle()
                            If triangle13_6.Top - 53 = ctrl3.Top And triangle13_6.Left = ctrl3.Left Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                    chiffrage()
                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else
                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    triangle13_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check, run even when nothing snapped: a placed piece with suffix _2, _4 or _6 at
        ' exactly this piece's position undoes the drop. The name test skips this piece itself,
        ' which is disabled after a snap and would otherwise match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step (2)
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 AndAlso ctrl4.Enabled = False Then
                        If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                            triangle13_6.Enabled = True
                            triangle13_6.Top = triangle13_1.Top
                            triangle13_6.Left = triangle13_1.Left
                            triangle13_6.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' The exercise window opens only when the first mode snapped. Pair 1 comes from the snap
        ' itself; pairs 2 and 3 are filled only when trd1 or trh1 was set.
        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop; earlier windows are not
            ' closed here.
            Dim calculseulform As New calculseul
            calculseulform.Show()
            ' operation picks the exercise shown by the sign: 1 adds, 2 subtracts, 3 multiplies, 4
            ' divides. Any other value leaves the operands and sign as the new form has them.
            If operation = 1 Then
                calculseulform.chiffre1.Text = chiffre2d
                calculseulform.chiffre2.Text = chiffre1g
                calculseulform.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the expected result is not negative.
                ' With chiffre2d = 3 and chiffre1g = 4, chiffre1 shows 4 and chiffre2 shows 3.
                ' Equal values take the Else branch, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calculseulform.chiffre1.Text = chiffre2d
                    calculseulform.chiffre2.Text = chiffre1g
                Else
                    calculseulform.chiffre1.Text = chiffre1g
                    calculseulform.chiffre2.Text = chiffre2d
                End If
                calculseulform.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int yields 1 or 2. That random pick sets the operand order
                ' for multiplication.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseulform.chiffre1.Text = chiffre2d
                    calculseulform.chiffre2.Text = chiffre1g
                Else
                    calculseulform.chiffre1.Text = chiffre1g
                    calculseulform.chiffre2.Text = chiffre2d
                End If
                calculseulform.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair as subtraction does, larger value first.
                If chiffre2d > chiffre1g Then
                    calculseulform.chiffre1.Text = chiffre2d
                    calculseulform.chiffre2.Text = chiffre1g
                Else
                    calculseulform.chiffre1.Text = chiffre1g
                    calculseulform.chiffre2.Text = chiffre2d
                End If
                calculseulform.signe1.Text = ":"
            End If
            ' Pair 2 combines the right neighbour's value chiffre3g with this piece's chiffre1d,
            ' using the same four operation cases as pair 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseulform.chiffre3.Text = chiffre3g
                    calculseulform.chiffre4.Text = chiffre1d
                    calculseulform.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseulform.chiffre3.Text = chiffre3g
                        calculseulform.chiffre4.Text = chiffre1d
                    Else
                        calculseulform.chiffre3.Text = chiffre1d
                        calculseulform.chiffre4.Text = chiffre3g
                    End If
                    calculseulform.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulform.chiffre3.Text = chiffre3g
                        calculseulform.chiffre4.Text = chiffre1d
                    Else
                        calculseulform.chiffre3.Text = chiffre1d
                        calculseulform.chiffre4.Text = chiffre3g
                    End If
                    calculseulform.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseulform.chiffre3.Text = chiffre3g
                        calculseulform.chiffre4.Text = chiffre1d
                    Else
                        calculseulform.chiffre3.Text = chiffre1d
                        calculseulform.chiffre4.Text = chiffre3g
                    End If
                    calculseulform.signe2.Text = ":"
                End If
            End If
            ' Pair 3 combines the upper neighbour's value chiffre4b with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseulform.chiffre5.Text = chiffre4b
                    calculseulform.chiffre6.Text = chiffre1h
                    calculseulform.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseulform.chiffre5.Text = chiffre4b
                        calculseulform.chiffre6.Text = chiffre1h
                    Else
                        calculseulform.chiffre5.Text = chiffre1h
                        calculseulform.chiffre6.Text = chiffre4b
                    End If
                    calculseulform.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulform.chiffre5.Text = chiffre4b
                        calculseulform.chiffre6.Text = chiffre1h
                    Else
                        calculseulform.chiffre5.Text = chiffre1h
                        calculseulform.chiffre6.Text = chiffre4b
                    End If
                    calculseulform.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseulform.chiffre5.Text = chiffre4b
                        calculseulform.chiffre6.Text = chiffre1h
                    Else
                        calculseulform.chiffre5.Text = chiffre1h
                        calculseulform.chiffre6.Text = chiffre4b
                    End If
                    calculseulform.signe3.Text = ":"
                End If
            End If
            ' A missing pair is shown as "/" in both operands and its result box, and the box is
            ' disabled so nothing can be typed in it.
            If trd1 = 0 Then
                calculseulform.chiffre3.Text = "/"
                calculseulform.chiffre4.Text = "/"
                calculseulform.resultat2.Text = "/"
                calculseulform.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseulform.chiffre5.Text = "/"
                calculseulform.chiffre6.Text = "/"
                calculseulform.resultat3.Text = "/"
                calculseulform.resultat3.Enabled = False
            End If
            ' When only the snap pair exists, the total box is marked and disabled too, leaving a
            ' single exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculseulform.total.Text = "/"
                calculseulform.total.Enabled = False
            End If
            'DONNE LAVALEURS DANS LES CARRES GRIS EN CHIFFRE MULTIPLE.

            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each operand slot of a present pair gets a label of
                ' nombrechiffre followed by " x". Labels for absent pairs are left as they were.
                calculseulform.m1.Text = nombrechiffre & " x"
                calculseulform.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseulform.m3.Text = nombrechiffre & " x"
                    calculseulform.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseulform.m5.Text = nombrechiffre & " x"
                    calculseulform.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second mode, tried only if the first snapped nothing: attach this piece to the left of a
        ' placed piece. It mirrors the first mode with the sides swapped.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step (2)
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle AndAlso ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                            couleur_triangle()
                            ' The snap window is centred 30 pixels left of the candidate. For a
                            ' candidate at Left 100, the drop's Left must lie between 60 and 80,
                            ' and the piece lands at 70.
                            If triangle13_6.Top - ctrl.Top <= 10 And triangle13_6.Top - ctrl.Top >= -10 And triangle13_6.Left - (ctrl.Left - 30) <= 10 And triangle13_6.Left - (ctrl.Left - 30) >= -10 Then
                                ' The candidate's "g" key must give code 2 or 4, because its left
                                ' side faces this piece's right side; its value is paired with
                                ' chiffre1d.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle13_6.Top = ctrl.Top
                                    triangle13_6.Left = ctrl.Left - 30
                                    triangle13_6.Enabled = False
                                    trg2 = 1
                                    ' gauche is set only in this mode and is not read anywhere in
                                    ' this method.
                                    gauche = 1
                                Else
                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The left neighbour, exactly 30 pixels to the left at the same Top, must give code 1
            ' or 4 for its "d" key. Its value chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step (2)
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 AndAlso ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                couleur_triangle()
                                If triangle13_6.Left - 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        triangle13_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The upper neighbour test is the same as in the first mode and writes the same
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step (2)
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 AndAlso ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Exact match: the upper neighbour must sit 53 pixels higher at
                                ' the same Left, one row above on the board.
                                If triangle13_6.Top - 53 = ctrl3.Top And triangle13_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        triangle13_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Same overlap check as in the first mode, made against the position this mode snapped
            ' to.
            For h = 1 To 61
                For i = 2 To 6 Step (2)
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 AndAlso ctrl4.Enabled = False Then
                            If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                                triangle13_6.Enabled = True
                                triangle13_6.Top = triangle13_1.Top
                                triangle13_6.Left = triangle13_1.Left
                                triangle13_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Exercise window for the second mode. Pair 1 is chiffre2g with chiffre1d, pair 2 is
            ' chiffre3d with chiffre1g, and pair 3 is chiffre4b with chiffre1h. The operation
            ' rules, "/" markers and multiple labels are the same as in the first window.
            If trg2 = 1 Then
                Dim calculseulform2 As New calculseul
                calculseulform2.Show()
                If operation = 1 Then
                    calculseulform2.chiffre1.Text = chiffre2g
                    calculseulform2.chiffre2.Text = chiffre1d
                    calculseulform2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseulform2.chiffre1.Text = chiffre2g
                        calculseulform2.chiffre2.Text = chiffre1d
                    Else
                        calculseulform2.chiffre1.Text = chiffre1d
                        calculseulform2.chiffre2.Text = chiffre2g
                    End If
                    calculseulform2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulform2.chiffre1.Text = chiffre2g
                        calculseulform2.chiffre2.Text = chiffre1d
                    Else
                        calculseulform2.chiffre1.Text = chiffre1d
                        calculseulform2.chiffre2.Text = chiffre2g
                    End If
                    calculseulform2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseulform2.chiffre1.Text = chiffre2g
                        calculseulform2.chiffre2.Text = chiffre1d
                    Else
                        calculseulform2.chiffre1.Text = chiffre1d
                        calculseulform2.chiffre2.Text = chiffre2g
                    End If
                    calculseulform2.signe1.Text = ":"
                End If
                ' The left neighbour's value faces this piece's left side, so it is paired with
                ' chiffre1g rather than chiffre1d.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseulform2.chiffre3.Text = chiffre3d
                        calculseulform2.chiffre4.Text = chiffre1g
                        calculseulform2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulform2.chiffre3.Text = chiffre3d
                            calculseulform2.chiffre4.Text = chiffre1g
                        Else
                            calculseulform2.chiffre3.Text = chiffre1g
                            calculseulform2.chiffre4.Text = chiffre3d
                        End If
                        calculseulform2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulform2.chiffre3.Text = chiffre3d
                            calculseulform2.chiffre4.Text = chiffre1g
                        Else
                            calculseulform2.chiffre3.Text = chiffre1g
                            calculseulform2.chiffre4.Text = chiffre3d
                        End If
                        calculseulform2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseulform2.chiffre3.Text = chiffre3d
                            calculseulform2.chiffre4.Text = chiffre1g
                        Else
                            calculseulform2.chiffre3.Text = chiffre1g
                            calculseulform2.chiffre4.Text = chiffre3d
                        End If
                        calculseulform2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseulform2.chiffre5.Text = chiffre4b
                        calculseulform2.chiffre6.Text = chiffre1h
                        calculseulform2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseulform2.chiffre5.Text = chiffre4b
                            calculseulform2.chiffre6.Text = chiffre1h
                        Else
                            calculseulform2.chiffre5.Text = chiffre1h
                            calculseulform2.chiffre6.Text = chiffre4b
                        End If
                        calculseulform2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulform2.chiffre5.Text = chiffre4b
                            calculseulform2.chiffre6.Text = chiffre1h
                        Else
                            calculseulform2.chiffre5.Text = chiffre1h
                            calculseulform2.chiffre6.Text = chiffre4b
                        End If
                        calculseulform2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseulform2.chiffre5.Text = chiffre4b
                            calculseulform2.chiffre6.Text = chiffre1h
                        Else
                            calculseulform2.chiffre5.Text = chiffre1h
                            calculseulform2.chiffre6.Text = chiffre4b
                        End If
                        calculseulform2.signe3.Text = ":"
                    End If
                End If
                ' The same missing-pair markings as the first window, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculseulform2.chiffre3.Text = "/"
                    calculseulform2.chiffre4.Text = "/"
                    calculseulform2.resultat2.Text = "/"
                    calculseulform2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseulform2.chiffre5.Text = "/"
                    calculseulform2.chiffre6.Text = "/"
                    calculseulform2.resultat3.Text = "/"
                    calculseulform2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseulform2.total.Text = "/"
                    calculseulform2.total.Enabled = False
                End If
                'DONNE LAVALEURS DANS LES CARRES GRIS EN CHIFFRE MULTIPLE.

                If chiffremultiple = 1 Then
                    calculseulform2.m1.Text = nombrechiffre & " x"
                    calculseulform2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseulform2.m3.Text = nombrechiffre & " x"
                        calculseulform2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseulform2.m5.Text = nombrechiffre & " x"
                        calculseulform2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third mode, only when neither side attachment snapped: place this piece directly under a
        ' placed piece, 53 pixels lower at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step (2)
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle AndAlso ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                            couleur_triangle()
                            ' 53 is taken off the vertical gap before the ±10 test. A candidate at
                            ' Top 200 and a drop at Top 258 give 258 − 200 − 53 = 5, so the piece
                            ' snaps to Top 253 at the candidate's Left.
                            If triangle13_6.Top - ctrl.Top - 53 <= 10 And triangle13_6.Top - ctrl.Top - 53 >= -10 And triangle13_6.Left - ctrl.Left <= 10 And triangle13_6.Left - ctrl.Left >= -10 Then
                                ' The candidate's "b" key must give code 3 or 4. Its value
                                ' chiffre2b faces this piece's upper side and is paired with
                                ' chiffre1h.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    triangle13_6.Top = ctrl.Top + 53
                                    triangle13_6.Left = ctrl.Left
                                    triangle13_6.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' With the piece under its target, the second side is the left neighbour 30 pixels
            ' away. It is checked with the "d" key, codes 1 or 4, as in the second mode.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step (2)
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 AndAlso ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                couleur_triangle()
                                If triangle13_6.Left - 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        triangle13_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The third side here is the right neighbour, 30 pixels to the right, checked with the
            ' "g" key and codes 2 or 4. Its value goes to chiffre4g, not chiffre4b, and trh3 marks
            ' it even though it is a side neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step (2)
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 AndAlso ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                couleur_triangle()
                                If triangle13_6.Left + 30 = ctrl3.Left And triangle13_6.Top = ctrl3.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                        chiffrage()

                                        chiffre4g = chiffreg
                                        trh3 = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        triangle13_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap check for the position under the target.
            For h = 1 To 61
                For i = 2 To 6 Step (2)
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 AndAlso ctrl4.Enabled = False Then
                            If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                                triangle13_6.Enabled = True
                                triangle13_6.Top = triangle13_1.Top
                                triangle13_6.Left = triangle13_1.Left
                                triangle13_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Third exercise window. Pair 1 is chiffre2b with chiffre1h, pair 2 is chiffre3d with
            ' chiffre1g, and pair 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseulform3 As New calculseul
                calculseulform3.Show()
                If operation = 1 Then
                    calculseulform3.chiffre1.Text = chiffre2b
                    calculseulform3.chiffre2.Text = chiffre1h
                    calculseulform3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseulform3.chiffre1.Text = chiffre2b
                        calculseulform3.chiffre2.Text = chiffre1h
                    Else
                        calculseulform3.chiffre1.Text = chiffre1h
                        calculseulform3.chiffre2.Text = chiffre2b
                    End If
                    calculseulform3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulform3.chiffre1.Text = chiffre2b
                        calculseulform3.chiffre2.Text = chiffre1h
                    Else
                        calculseulform3.chiffre1.Text = chiffre1h
                        calculseulform3.chiffre2.Text = chiffre2b
                    End If
                    calculseulform3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseulform3.chiffre1.Text = chiffre2b
                        calculseulform3.chiffre2.Text = chiffre1h
                    Else
                        calculseulform3.chiffre1.Text = chiffre1h
                        calculseulform3.chiffre2.Text = chiffre2b
                    End If
                    calculseulform3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseulform3.chiffre3.Text = chiffre3d
                        calculseulform3.chiffre4.Text = chiffre1g
                        calculseulform3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulform3.chiffre3.Text = chiffre3d
                            calculseulform3.chiffre4.Text = chiffre1g
                        Else
                            calculseulform3.chiffre3.Text = chiffre1g
                            calculseulform3.chiffre4.Text = chiffre3d
                        End If
                        calculseulform3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulform3.chiffre3.Text = chiffre3d
                            calculseulform3.chiffre4.Text = chiffre1g
                        Else
                            calculseulform3.chiffre3.Text = chiffre1g
                            calculseulform3.chiffre4.Text = chiffre3d
                        End If
                        calculseulform3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseulform3.chiffre3.Text = chiffre3d
                            calculseulform3.chiffre4.Text = chiffre1g
                        Else
                            calculseulform3.chiffre3.Text = chiffre1g
                            calculseulform3.chiffre4.Text = chiffre3d
                        End If
                        calculseulform3.signe2.Text = ":"
                    End If
                End If
                ' Slots 5 and 6 carry the right neighbour's pair in this mode, since the upper
                ' side is already used by the snap.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseulform3.chiffre5.Text = chiffre4g
                        calculseulform3.chiffre6.Text = chiffre1d
                        calculseulform3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseulform3.chiffre5.Text = chiffre4g
                            calculseulform3.chiffre6.Text = chiffre1d
                        Else
                            calculseulform3.chiffre5.Text = chiffre1d
                            calculseulform3.chiffre6.Text = chiffre4g
                        End If
                        calculseulform3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulform3.chiffre5.Text = chiffre4g
                            calculseulform3.chiffre6.Text = chiffre1d
                        Else
                            calculseulform3.chiffre5.Text = chiffre1d
                            calculseulform3.chiffre6.Text = chiffre4g
                        End If
                        calculseulform3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseulform3.chiffre5.Text = chiffre4g
                            calculseulform3.chiffre6.Text = chiffre1d
                        Else
                            calculseulform3.chiffre5.Text = chiffre1d
                            calculseulform3.chiffre6.Text = chiffre4g
                        End If
                        calculseulform3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseulform3.chiffre3.Text = "/"
                    calculseulform3.chiffre4.Text = "/"
                    calculseulform3.resultat2.Text = "/"
                    calculseulform3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseulform3.chiffre5.Text = "/"
                    calculseulform3.chiffre6.Text = "/"
                    calculseulform3.resultat3.Text = "/"
                    calculseulform3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseulform3.total.Text = "/"
                    calculseulform3.total.Enabled = False
                End If
                'DONNE LAVALEURS DANS LES CARRES GRIS EN CHIFFRE MULTIPLE.

                If chiffremultiple = 1 Then
                    calculseulform3.m1.Text = nombrechiffre & " x"
                    calculseulform3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseulform3.m3.Text = nombrechiffre & " x"
                        calculseulform3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseulform3.m5.Text = nombrechiffre & " x"
                        calculseulform3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No mode snapped, whether the drop was too low or no placed piece lay within range: the
        ' piece goes back to triangle13_1's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_6.Top = triangle13_1.Top
            triangle13_6.Left = triangle13_1.Left
        End If
        ' Reaching this line after a snap means every side check and the overlap check passed.
        ' compteurtriangle counts accepted drops and its total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
