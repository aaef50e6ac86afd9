' Handles the mouse release on triangle21_6 inside Panel1: a right click swaps it for
' triangle21_1, and a left release tries to snap it against an already placed triangle and then
' builds an arithmetic exercise from the numbers on the touching edges. Three attachment modes are
' tried in order: to the right of a placed triangle, to its left, then below it. Each mode uses a
' 10-pixel tolerance, and a later mode runs only if no earlier one snapped. After a snap, the
' other two edges are checked for exact contact with further placed triangles. Placed triangles
' are found by name (triangleN_M) and by Enabled = False, and their edge colour and number come
' from couleur_triangle and chiffrage through the shared fields couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreb. A colour mismatch or an overlap aborts the drop, while a
' success opens a filled calculseul form, enables Timer2 and raises the counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle21_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_6.MouseUpEvent
        ' A right click hides this piece and shows triangle21_1. Every rejected drop sends this
        ' piece back to triangle21_1's position. The placement checks below do not run after the
        ' swap.
        If e.button = 2 Then
            triangle21_6.Visible = False
            triangle21_1.Visible = True
            triangle21_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the shared _mouseDown flag; any other button value except 2
        ' leaves it as it was and still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        '-------------------------------------------1
        Dim grille1 As calculseul
        '----------------------------------------1
        trg1 = 0
        ' The nine contact flags are class-level fields shared by the three blocks below. They are
        ' zeroed on every release so that a previous drop's contacts cannot make this drop show a
        ' form or raise the counter.
        trd1 = 0
        trh1 = 0
        '-----------------------------------------2 et triple 2
        Dim grille As calculseul
        trg2 = 0
        trd2 = 0
        trh2 = 0
        '-----------------------------------------3 et triple3
        Dim grille3 As calculseul
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '-----------------------------------------------------
        chiffre1g = 5
        chiffre1d = 2
        chiffre1h = 7
        ' First mode: look for a placed triangle that this one can sit immediately to the right
        ' of. Only odd suffixes 1, 3 and 5 are scanned, for rows 1 to 61, so triangle21_6 itself
        ' (suffix 6) is never matched here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix and keeps the rest,
                ' so "triangle21_3" gives "21_3" and couleur1 becomes "coul21_3d".
                triangle = "triangle" & a & "_" & b
                ' Every candidate name walks the whole Panel1 control list, so up to 183 names are
                ' compared against every control on each release.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height test only allows
                        ' snapping while this triangle's Top is more than one triangle height
                        ' above socle1's Top.
                        If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, so couleur1 must be
                            ' assigned first; the "d" suffix asks for the neighbour's right-edge
                            ' colour.
                            couleur_triangle()
                            ' Tolerance window: the target spot is (ctrl.Top, ctrl.Left + 30). For
                            ' example, with ctrl at Top 200 and Left 120, a drop at Top 205 and
                            ' Left 148 gives differences 5 and -2, both within ±10, so it snaps to
                            ' Top 200 and Left 150.
                            If triangle21_6.Top - ctrl.Top <= 10 And triangle21_6.Top - ctrl.Top >= -10 And triangle21_6.Left - (ctrl.Left + 30) <= 10 And triangle21_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's right edge must have colour 2 or 4. Colour 4 is
                                ' accepted on every edge in this file, while 1 goes with "g", 2
                                ' with "d" and 3 with "b".
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is driven by the chiffre key set on the line
                                    ' above, and its right-edge result is read back from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle21_6.Top = ctrl.Top
                                    triangle21_6.Left = ctrl.Left + 30
                                    ' Disabling marks this triangle as placed, so later scans by
                                    ' other triangles treat it as a fixed neighbour.
                                    triangle21_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The scan is abandoned here with trg1 still 0, so no form is
                                    ' shown and the counter is left unchanged.
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second edge of mode one: a placed triangle whose left edge touches this one's right
        ' edge. Positions are compared exactly because this triangle has just been snapped.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: if this triangle was snapped to Left 150 and Top 200,
                                ' the neighbour must sit exactly at Left 180 and Top 200.
                                If triangle21_6.Left + 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        ' Re-enabling undoes the "placed" mark set by the snap, so
                                        ' the returned triangle can be dragged again and is not
                                        ' counted as a neighbour by other triangles.
                                        triangle21_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge of mode one: a placed triangle directly above, one row pitch of 53 pixels
        ' higher and at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with this triangle at Top 253, the neighbour must be at
                                ' Top 200 with an identical Left.
                                If triangle21_6.Top - 53 = ctrl3.Top And triangle21_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper neighbour's "b" edge number is stored for
                                        ' pairing with this triangle's top number chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        triangle21_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over even suffixes 2, 4 and 6. If another placed even-numbered triangle
        ' already occupies exactly this Top and Left, the drop is undone. The check runs whether
        ' or not anything snapped, and it exits before any form or counter update.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this triangle, which has an even suffix and
                            ' is itself disabled after a snap.
                            If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                triangle21_6.Enabled = True
                                '------------------2
                                triangle21_6.Top = triangle21_1.Top
                                triangle21_6.Left = triangle21_1.Left
                                '---127
                                triangle21_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' A fresh calculseul form is created and shown for each successful drop; row 1 is always
        ' filled, and rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            grille1 = New calculseul
            grille1.Show()
            Timer2.Enabled = True
            ' valide.Text is set to "1" and Timer2 is enabled on every successful snap in all
            ' three modes.
            valide.Text = "1"
            ' Operation codes as used here: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. For any other value the operand and sign fields of the row are left
            ' untouched.
            If operation = 1 Then
                ' In mode one, row 1 pairs the left neighbour's right number (chiffre2d) with this
                ' triangle's left number (5).
                grille1.chiffre1.Text = chiffre2d
                grille1.chiffre2.Text = chiffre1g
                grille1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is placed first. For example, if chiffre2d is 3
                ' and chiffre1g is 5, the row reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    grille1.chiffre1.Text = chiffre2d
                    grille1.chiffre2.Text = chiffre1g
                Else
                    grille1.chiffre1.Text = chiffre1g
                    grille1.chiffre2.Text = chiffre2d
                End If
                grille1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2, which picks one of
                ' the two operand orders at random for multiplication.
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    grille1.chiffre1.Text = chiffre2d
                    grille1.chiffre2.Text = chiffre1g
                Else
                    grille1.chiffre1.Text = chiffre1g
                    grille1.chiffre2.Text = chiffre2d
                End If
                grille1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    grille1.chiffre1.Text = chiffre2d
                    grille1.chiffre2.Text = chiffre1g
                Else
                    grille1.chiffre1.Text = chiffre1g
                    grille1.chiffre2.Text = chiffre2d
                End If
                grille1.signe1.Text = ":"
            End If
            ' Row 2 uses the right-hand contact found by the second scan: the neighbour's left
            ' number chiffre3g against this triangle's right number (2).
            If trd1 = 1 Then
                If operation = 1 Then
                    grille1.chiffre3.Text = chiffre3g
                    grille1.chiffre4.Text = chiffre1d
                    grille1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        grille1.chiffre3.Text = chiffre3g
                        grille1.chiffre4.Text = chiffre1d
                    Else
                        grille1.chiffre3.Text = chiffre1d
                        grille1.chiffre4.Text = chiffre3g
                    End If
                    grille1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        grille1.chiffre3.Text = chiffre3g
                        grille1.chiffre4.Text = chiffre1d
                    Else
                        grille1.chiffre3.Text = chiffre1d
                        grille1.chiffre4.Text = chiffre3g
                    End If
                    grille1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        grille1.chiffre3.Text = chiffre3g
                        grille1.chiffre4.Text = chiffre1d
                    Else
                        grille1.chiffre3.Text = chiffre1d
                        grille1.chiffre4.Text = chiffre3g
                    End If
                    grille1.signe2.Text = ":"
                End If
            End If
            ' Row 3 uses the upper contact: the neighbour's bottom number chiffre4b against this
            ' triangle's top number (7).
            If trh1 = 1 Then
                If operation = 1 Then
                    grille1.chiffre5.Text = chiffre4b
                    grille1.chiffre6.Text = chiffre1h
                    grille1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        grille1.chiffre5.Text = chiffre4b
                        grille1.chiffre6.Text = chiffre1h
                    Else
                        grille1.chiffre5.Text = chiffre1h
                        grille1.chiffre6.Text = chiffre4b
                    End If
                    grille1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        grille1.chiffre5.Text = chiffre4b
                        grille1.chiffre6.Text = chiffre1h
                    Else
                        grille1.chiffre5.Text = chiffre1h
                        grille1.chiffre6.Text = chiffre4b
                    End If
                    grille1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        grille1.chiffre5.Text = chiffre4b
                        grille1.chiffre6.Text = chiffre1h
                    Else
                        grille1.chiffre5.Text = chiffre1h
                        grille1.chiffre6.Text = chiffre4b
                    End If
                    grille1.signe3.Text = ":"
                End If
            End If
            '--------------------------------------
            If trd1 = 0 Then
                ' A missing contact is shown as "/" and its result box is disabled, so only
                ' touching edges produce exercises.
                grille1.chiffre3.Text = "/"
                grille1.chiffre4.Text = "/"
                grille1.resultat2.Text = "/"
                grille1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                grille1.chiffre5.Text = "/"
                grille1.chiffre6.Text = "/"
                grille1.resultat3.Text = "/"
                grille1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                ' The total is disabled only when both extra rows are missing, meaning only row 1
                ' carries an exercise.
                grille1.total.Text = "/"
                grille1.total.Enabled = False
            End If
            '----------------------x
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each active row's m labels are prefixed with
                ' nombrechiffre followed by " x"; rows without a contact keep their labels.
                grille1.m1.Text = nombrechiffre & " x"
                grille1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    grille1.m3.Text = nombrechiffre & " x"
                    grille1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    grille1.m5.Text = nombrechiffre & " x"
                    grille1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '----------------------------------------------- fin de 1 2 3------------------'

        If trg1 = 0 Then

            ' Second mode, tried only when mode one did not snap: this triangle goes immediately
            ' to the left of a placed triangle, so the neighbour's left-edge ("g") colour is
            ' checked.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is now ctrl.Left - 30. For example, with ctrl at
                                ' Left 120, a drop at Left 95 gives 95 - 90 = 5, which is within
                                ' ±10, so it snaps to Left 90.
                                If triangle21_6.Top - ctrl.Top <= 10 And triangle21_6.Top - ctrl.Top >= -10 And triangle21_6.Left - (ctrl.Left - 30) <= 10 And triangle21_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The neighbour's left edge must have colour 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_6.Top = ctrl.Top
                                        triangle21_6.Left = ctrl.Left - 30
                                        triangle21_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode; nothing in this
                                        ' handler reads it back.
                                        gauche = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        ' As in mode one, this rejection leaves every contact flag
                                        ' at 0, so the later modes are skipped, the form is not
                                        ' shown and the counter does not change.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second edge of mode two: a placed triangle on the left whose right edge ("d")
            ' touches this triangle's left edge, checked by exact position.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: if this triangle was snapped to Left 90, the
                                    ' neighbour must sit exactly at Left 60 with the same Top.
                                    If triangle21_6.Left - 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            ' Re-enabling is needed because the snap above
                                            ' disabled this triangle.
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third edge of mode two: the same upper-neighbour check as in mode one, storing into
            ' the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle21_6.Top - 53 = ctrl3.Top And triangle21_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for mode two because mode one's check ran before this
            ' snap moved the triangle.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                    triangle21_6.Enabled = True
                                    '------------------2
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    '---127
                                    triangle21_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode two's form pairs the right neighbour's left number chiffre2g with this
            ' triangle's right number (2) in row 1.
            If trg2 = 1 Then
                grille = New calculseul
                grille.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    grille.chiffre1.Text = chiffre2g
                    grille.chiffre2.Text = chiffre1d
                    grille.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        grille.chiffre1.Text = chiffre2g
                        grille.chiffre2.Text = chiffre1d
                    Else
                        grille.chiffre1.Text = chiffre1d
                        grille.chiffre2.Text = chiffre2g
                    End If
                    grille.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        grille.chiffre1.Text = chiffre2g
                        grille.chiffre2.Text = chiffre1d
                    Else
                        grille.chiffre1.Text = chiffre1d
                        grille.chiffre2.Text = chiffre2g
                    End If
                    grille.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        grille.chiffre1.Text = chiffre2g
                        grille.chiffre2.Text = chiffre1d
                    Else
                        grille.chiffre1.Text = chiffre1d
                        grille.chiffre2.Text = chiffre2g
                    End If
                    grille.signe1.Text = ":"
                End If
                ' Row 2 here pairs the left neighbour's right number chiffre3d with this
                ' triangle's left number (5).
                If trd2 = 1 Then
                    If operation = 1 Then
                        grille.chiffre3.Text = chiffre3d
                        grille.chiffre4.Text = chiffre1g
                        grille.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            grille.chiffre3.Text = chiffre3d
                            grille.chiffre4.Text = chiffre1g
                        Else
                            grille.chiffre3.Text = chiffre1g
                            grille.chiffre4.Text = chiffre3d
                        End If
                        grille.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            grille.chiffre3.Text = chiffre3d
                            grille.chiffre4.Text = chiffre1g
                        Else
                            grille.chiffre3.Text = chiffre1g
                            grille.chiffre4.Text = chiffre3d
                        End If
                        grille.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            grille.chiffre3.Text = chiffre3d
                            grille.chiffre4.Text = chiffre1g
                        Else
                            grille.chiffre3.Text = chiffre1g
                            grille.chiffre4.Text = chiffre3d
                        End If
                        grille.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again pairs the upper neighbour's bottom number with this triangle's top
                ' number (7).
                If trh2 = 1 Then
                    If operation = 1 Then
                        grille.chiffre5.Text = chiffre4b
                        grille.chiffre6.Text = chiffre1h
                        grille.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            grille.chiffre5.Text = chiffre4b
                            grille.chiffre6.Text = chiffre1h
                        Else
                            grille.chiffre5.Text = chiffre1h
                            grille.chiffre6.Text = chiffre4b
                        End If
                        grille.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            grille.chiffre5.Text = chiffre4b
                            grille.chiffre6.Text = chiffre1h
                        Else
                            grille.chiffre5.Text = chiffre1h
                            grille.chiffre6.Text = chiffre4b
                        End If
                        grille.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            grille.chiffre5.Text = chiffre4b
                            grille.chiffre6.Text = chiffre1h
                        Else
                            grille.chiffre5.Text = chiffre1h
                            grille.chiffre6.Text = chiffre4b
                        End If
                        grille.signe3.Text = ":"
                    End If
                End If
                '--------------------------------------
                If trd2 = 0 Then
                    ' The same placeholder rules as mode one apply, keyed on trd2 and trh2.
                    grille.chiffre3.Text = "/"
                    grille.chiffre4.Text = "/"
                    grille.resultat2.Text = "/"
                    grille.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    grille.chiffre5.Text = "/"
                    grille.chiffre6.Text = "/"
                    grille.resultat3.Text = "/"
                    grille.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    grille.total.Text = "/"
                    grille.total.Enabled = False
                End If
                '----------------------x
                If chiffremultiple = 1 Then
                    ' The multiplier labels follow the same pattern, so rows 2 and 3 only get them
                    ' when their contact was found.
                    grille.m1.Text = nombrechiffre & " x"
                    grille.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        grille.m3.Text = nombrechiffre & " x"
                        grille.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        grille.m5.Text = nombrechiffre & " x"
                        grille.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '--------------------------------------------------fin de 1 2 etc-----------------------------------------'

        If trg1 = 0 And trg2 = 0 Then

            ' Third mode, tried only when neither side attachment snapped: this triangle goes
            ' directly below a placed triangle, and that triangle's "b" edge colour must be 3 or
            ' 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target spot is ctrl.Top + 53 at the same Left. For example,
                                ' with ctrl at Top 100, a drop at Top 160 gives 160 - 100 - 53 =
                                ' 7, which is within ±10, so it snaps to Top 153.
                                If triangle21_6.Top - ctrl.Top - 53 <= 10 And triangle21_6.Top - ctrl.Top - 53 >= -10 And triangle21_6.Left - ctrl.Left <= 10 And triangle21_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap moves this triangle exactly one row pitch below
                                        ' the neighbour, matching the -53 offset used by the
                                        ' upper-neighbour checks in the other modes.
                                        triangle21_6.Top = ctrl.Top + 53
                                        triangle21_6.Left = ctrl.Left
                                        triangle21_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second edge of mode three: a placed neighbour on the left, whose right-edge number
            ' goes into chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour must be exactly 30 pixels to the left at
                                    ' the same Top.
                                    If triangle21_6.Left - 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third edge of mode three is a right-hand neighbour (not an upper one); its left-edge
            ' number is stored in chiffre4g and flagged by trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour must be exactly 30 pixels to the right
                                    ' at the same Top, and its left edge must have colour 1 or 4.
                                    If triangle21_6.Left + 30 = ctrl3.Left And triangle21_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated after mode three's snap, which changes Top by the row
            ' pitch.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                    triangle21_6.Enabled = True
                                    '------------------2
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    '---127
                                    triangle21_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode three's form: row 1 is the upper neighbour's bottom number against this
            ' triangle's top number (7), row 2 the left contact against 5, and row 3 the right
            ' contact against 2.
            If trg3 = 1 Then
                grille3 = New calculseul
                grille3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' The operand ordering and sign rules per operation code are the same as in
                    ' modes one and two.
                    grille3.chiffre1.Text = chiffre2b
                    grille3.chiffre2.Text = chiffre1h
                    grille3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        grille3.chiffre1.Text = chiffre2b
                        grille3.chiffre2.Text = chiffre1h
                    Else
                        grille3.chiffre1.Text = chiffre1h
                        grille3.chiffre2.Text = chiffre2b
                    End If
                    grille3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        grille3.chiffre1.Text = chiffre2b
                        grille3.chiffre2.Text = chiffre1h
                    Else
                        grille3.chiffre1.Text = chiffre1h
                        grille3.chiffre2.Text = chiffre2b
                    End If
                    grille3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        grille3.chiffre1.Text = chiffre2b
                        grille3.chiffre2.Text = chiffre1h
                    Else
                        grille3.chiffre1.Text = chiffre1h
                        grille3.chiffre2.Text = chiffre2b
                    End If
                    grille3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        grille3.chiffre3.Text = chiffre3d
                        grille3.chiffre4.Text = chiffre1g
                        grille3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            grille3.chiffre3.Text = chiffre3d
                            grille3.chiffre4.Text = chiffre1g
                        Else
                            grille3.chiffre3.Text = chiffre1g
                            grille3.chiffre4.Text = chiffre3d
                        End If
                        grille3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            grille3.chiffre3.Text = chiffre3d
                            grille3.chiffre4.Text = chiffre1g
                        Else
                            grille3.chiffre3.Text = chiffre1g
                            grille3.chiffre4.Text = chiffre3d
                        End If
                        grille3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            grille3.chiffre3.Text = chiffre3d
                            grille3.chiffre4.Text = chiffre1g
                        Else
                            grille3.chiffre3.Text = chiffre1g
                            grille3.chiffre4.Text = chiffre3d
                        End If
                        grille3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        grille3.chiffre5.Text = chiffre4g
                        grille3.chiffre6.Text = chiffre1d
                        grille3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            grille3.chiffre5.Text = chiffre4g
                            grille3.chiffre6.Text = chiffre1d
                        Else
                            grille3.chiffre5.Text = chiffre1d
                            grille3.chiffre6.Text = chiffre4g
                        End If
                        grille3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            grille3.chiffre5.Text = chiffre4g
                            grille3.chiffre6.Text = chiffre1d
                        Else
                            grille3.chiffre5.Text = chiffre1d
                            grille3.chiffre6.Text = chiffre4g
                        End If
                        grille3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            grille3.chiffre5.Text = chiffre4g
                            grille3.chiffre6.Text = chiffre1d
                        Else
                            grille3.chiffre5.Text = chiffre1d
                            grille3.chiffre6.Text = chiffre4g
                        End If
                        grille3.signe3.Text = ":"
                    End If
                End If
                '--------------------------------------
                If trd3 = 0 Then
                    ' Placeholders and disabled result boxes mark the missing left (row 2) or
                    ' right (row 3) contacts.
                    grille3.chiffre3.Text = "/"
                    grille3.chiffre4.Text = "/"
                    grille3.resultat2.Text = "/"
                    grille3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    grille3.chiffre5.Text = "/"
                    grille3.chiffre6.Text = "/"
                    grille3.resultat3.Text = "/"
                    grille3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    grille3.total.Text = "/"
                    grille3.total.Enabled = False
                End If
                '----------------------x
                If chiffremultiple = 1 Then
                    ' Multiplier labels are set only for rows that have a contact.
                    grille3.m1.Text = nombrechiffre & " x"
                    grille3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        grille3.m3.Text = nombrechiffre & " x"
                        grille3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        grille3.m5.Text = nombrechiffre & " x"
                        grille3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ''''
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no mode snapped, the triangle is returned to triangle21_1's position. It stays
            ' enabled because no snap disabled it.
            triangle21_6.Top = triangle21_1.Top
            triangle21_6.Left = triangle21_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises by one per successful drop. Every rejection path exits earlier, so
            ' a drop that snapped but then failed a colour or overlap check is not counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
