' Handles the release of the dragged tile triangle12_4 on Panel1. It tries to snap the tile beside
' a placed tile, checks that the touching sides agree, and if they do opens a calculseul form with
' one arithmetic exercise per matching edge. Three attachment attempts run in order: a placed
' odd-suffix tile 30 px to the left, then 30 px to the right, then 53 px above. A later attempt
' runs only when the earlier ones attached nothing, as recorded in trg1, trg2 and trg3. After
' snapping, the two remaining sides are checked at exact offsets and an overlap with a placed
' even-suffix tile is rejected; any failed check sends the tile back to triangle12_1's position.
' Form-level state links this handler to the rest of the form: couleur1/couleur, chiffre and the
' chiffrage results, operation, chiffremultiple, nombrechiffre and compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle12_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_4.MouseUpEvent
        ' Right button hides this tile and shows triangle12_5 on top in its place. The drop checks
        ' below do not run for triangle12_4.
        If e.button = 2 Then
            triangle12_4.Visible = False
            triangle12_5.Visible = True
            triangle12_5.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any other button value except 2, such as 4
        ' for the middle button, leaves _mouseDown as it was but still runs every drop check
        ' below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags record, for attempts 1, 2 and 3, whether the main neighbour (trg), the
        ' second side (trd) and the third side (trh) matched. They are not local, so they must be
        ' zeroed on every release; the result form and the counter at the end read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own three edge values. In every exercise built below, chiffre1g is
        ' paired with a neighbour's "d" value, chiffre1d with a neighbour's "g" value and
        ' chiffre1h with a neighbour's "b" value.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1h = 9

        ' First attempt: scan the names triangle1_1 through triangle61_5, odd suffixes only, for a
        ' placed tile lying just left of the release point. Each built name is compared against
        ' every control in Panel1, so a name with no matching control is skipped silently.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed tile. The height guard
                        ' accepts only drops whose top is more than one triangle1_1 height above
                        ' socle1's top, so a release near or over socle1 never snaps in this
                        ' attempt.
                        If ctrl.Enabled = False And triangle12_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle7_3" gives "7_3" and couleur1 becomes "coul7_3d".
                            ' couleur_triangle runs with couleur1 set, and couleur is tested
                            ' afterwards. This happens for every placed candidate, before the
                            ' distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance window is ±10 px on both axes around the spot 30 px
                            ' right of the candidate. Candidate at Left 100, Top 200 and release
                            ' at Left 137, Top 195 gives 7 and −5, so the tile snaps to Left 130,
                            ' Top 200. At Left 141 the gap is 11 and this candidate is ignored.
                            If triangle12_4.Top - ctrl.Top <= 10 And triangle12_4.Top - ctrl.Top >= -10 And triangle12_4.Left - (ctrl.Left + 30) <= 10 And triangle12_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 accept this side. Any other value
                                ' counts as a mismatch, not a miss.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage is called with chiffre holding the same "coul…d"
                                    ' key. Its result is read from chiffred and kept in chiffre2d
                                    ' for exercise row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is snapped to exact coordinates because the
                                    ' follow-up neighbour checks below compare positions with
                                    ' strict equality and no tolerance. Disabling the tile gives
                                    ' it the same placed mark this handler looks for on other
                                    ' tiles.
                                    triangle12_4.Top = ctrl.Top
                                    triangle12_4.Left = ctrl.Left + 30
                                    triangle12_4.Enabled = False
                                    ' Setting trg1 also stops the second and third attempts from
                                    ' running, since they are gated on trg1 = 0.
                                    trg1 = 1
                                Else
                                    ' On a mismatch the tile returns to triangle12_1's position
                                    ' and the handler stops, so no exercise is shown and the
                                    ' counter is unchanged. The tile is still enabled here,
                                    ' because disabling happens only on acceptance.
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side after snapping: a placed odd tile exactly 30 px to the right at the same Top
        ' must show a "g" colour of 1 or 4. For a tile at Left 130, Top 200, that neighbour must
        ' be at Left 160, Top 200.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A neighbour off by even one pixel is simply not seen: it is
                                ' neither accepted nor rejected, and exercise row 2 stays empty.
                                If triangle12_4.Left + 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's value is kept for exercise row 2,
                                        ' where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch after snapping undoes the placement. Position
                                        ' is reset and Enabled restored, because the tile was
                                        ' disabled at the snap. The handler exits before any form
                                        ' or counter update, even though trg1 is already 1.
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed odd tile exactly 53 px higher at the same Left must show a "b"
        ' colour of 2 or 4. For a tile at Top 200, that neighbour is at Top 147; its value feeds
        ' row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle12_4.Top - 53 = ctrl3.Top And triangle12_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard over even-suffix names (2, 4, 6). If another placed even tile sits at
        ' exactly the same Top and Left, the drop is undone. It runs even when trg1 is 0, so an
        ' unsnapped tile resting exactly on a placed even tile is also sent back. The name test
        ' stops the tile from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                triangle12_4.Enabled = True
                                triangle12_4.Top = triangle12_1.Top
                                triangle12_4.Left = triangle12_1.Left
                                triangle12_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The exercise form is built only when the first attempt attached and every later check
        ' passed. The form is shown first and its labels are filled afterwards. Row 1 always pairs
        ' the left neighbour's chiffre2d with the tile's chiffre1g.
        If trg1 = 1 Then
            Dim formresultat As New calculseul
            formresultat.Show()
            ' operation chooses the sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other value leaves the
            ' row's operands and sign as the new form created them, while the "/" blanking below
            ' still runs.
            If operation = 1 Then
                formresultat.chiffre1.Text = chiffre2d
                formresultat.chiffre2.Text = chiffre1g
                formresultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first: chiffre2d = 5 with chiffre1g = 3
                ' shows 5 - 3, and chiffre2d = 2 shows 3 - 2. On a tie the Else branch runs, with
                ' equal numbers either way.
                If chiffre2d > chiffre1g Then
                    formresultat.chiffre1.Text = chiffre2d
                    formresultat.chiffre2.Text = chiffre1g
                Else
                    formresultat.chiffre1.Text = chiffre1g
                    formresultat.chiffre2.Text = chiffre2d
                End If
                formresultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with equal chance and decides which operand of the
                ' product is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    formresultat.chiffre1.Text = chiffre2d
                    formresultat.chiffre2.Text = chiffre1g
                Else
                    formresultat.chiffre1.Text = chiffre1g
                    formresultat.chiffre2.Text = chiffre2d
                End If
                formresultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so the dividend is
                ' never the smaller of the two values.
                If chiffre2d > chiffre1g Then
                    formresultat.chiffre1.Text = chiffre2d
                    formresultat.chiffre2.Text = chiffre1g
                Else
                    formresultat.chiffre1.Text = chiffre1g
                    formresultat.chiffre2.Text = chiffre2d
                End If
                formresultat.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same per-operation ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    formresultat.chiffre3.Text = chiffre3g
                    formresultat.chiffre4.Text = chiffre1d
                    formresultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formresultat.chiffre3.Text = chiffre3g
                        formresultat.chiffre4.Text = chiffre1d
                    Else
                        formresultat.chiffre3.Text = chiffre1d
                        formresultat.chiffre4.Text = chiffre3g
                    End If
                    formresultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formresultat.chiffre3.Text = chiffre3g
                        formresultat.chiffre4.Text = chiffre1d
                    Else
                        formresultat.chiffre3.Text = chiffre1d
                        formresultat.chiffre4.Text = chiffre3g
                    End If
                    formresultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formresultat.chiffre3.Text = chiffre3g
                        formresultat.chiffre4.Text = chiffre1d
                    Else
                        formresultat.chiffre3.Text = chiffre1d
                        formresultat.chiffre4.Text = chiffre3g
                    End If
                    formresultat.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the upper neighbour matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    formresultat.chiffre5.Text = chiffre4b
                    formresultat.chiffre6.Text = chiffre1h
                    formresultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        formresultat.chiffre5.Text = chiffre4b
                        formresultat.chiffre6.Text = chiffre1h
                    Else
                        formresultat.chiffre5.Text = chiffre1h
                        formresultat.chiffre6.Text = chiffre4b
                    End If
                    formresultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formresultat.chiffre5.Text = chiffre4b
                        formresultat.chiffre6.Text = chiffre1h
                    Else
                        formresultat.chiffre5.Text = chiffre1h
                        formresultat.chiffre6.Text = chiffre4b
                    End If
                    formresultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        formresultat.chiffre5.Text = chiffre4b
                        formresultat.chiffre6.Text = chiffre1h
                    Else
                        formresultat.chiffre5.Text = chiffre1h
                        formresultat.chiffre6.Text = chiffre4b
                    End If
                    formresultat.signe3.Text = ":"
                End If
            End If

            ' For each side without a match, its two operand labels and result box show "/", and
            ' the box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                formresultat.chiffre3.Text = "/"
                formresultat.chiffre4.Text = "/"
                formresultat.resultat2.Text = "/"
                formresultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                formresultat.chiffre5.Text = "/"
                formresultat.chiffre6.Text = "/"
                formresultat.resultat3.Text = "/"
                formresultat.resultat3.Enabled = False
            End If
            ' With only row 1 present, the total box is blanked and disabled too. It stays active
            ' whenever at least one extra row exists.
            If trd1 = 0 And trh1 = 0 Then
                formresultat.total.Text = "/"
                formresultat.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label pair of a shown row gets nombrechiffre
            ' followed by " x" in m1–m6; for example, nombrechiffre 10 gives "10 x". Rows 2 and 3
            ' get it only when they exist.
            If chiffremultiple = 1 Then
                formresultat.m1.Text = nombrechiffre & " x"
                formresultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formresultat.m3.Text = nombrechiffre & " x"
                    formresultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    formresultat.m5.Text = nombrechiffre & " x"
                    formresultat.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second attempt, reached only when the first attached nothing. It mirrors the first,
        ' looking for a placed odd tile about 30 px right of the release point whose "g" side must
        ' be 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on ctrl.Left − 30. Candidate at Left 160,
                                ' Top 200 and release at Left 125, Top 204 gives −5 and 4, so the
                                ' tile snaps to Left 130, Top 200.
                                If triangle12_4.Top - ctrl.Top <= 10 And triangle12_4.Top - ctrl.Top >= -10 And triangle12_4.Left - (ctrl.Left - 30) <= 10 And triangle12_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_4.Top = ctrl.Top
                                        triangle12_4.Left = ctrl.Left - 30
                                        triangle12_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt and is not read or
                                        ' cleared anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' This is the same rejection as in attempt one: position
                                        ' reset and exit, with the tile still enabled.
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Follow-up on the left: a placed odd tile exactly 30 px left at the same Top must
            ' have a "d" colour of 3 or 4. Its value goes to chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_4.Left - 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour check, identical to attempt one. It reuses chiffre4b, so row 3 again
            ' pairs that value with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle12_4.Top - 53 = ctrl3.Top And triangle12_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard is repeated here because this attempt may have moved the tile. It
            ' runs only inside the trg1 = 0 branch.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                    triangle12_4.Enabled = True
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    triangle12_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this form, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g and row 3 pairs chiffre4b with chiffre1h. Sign and ordering rules are the
            ' same as in attempt one.
            If trg2 = 1 Then
                Dim formresultat As New calculseul
                formresultat.Show()
                If operation = 1 Then
                    formresultat.chiffre1.Text = chiffre2g
                    formresultat.chiffre2.Text = chiffre1d
                    formresultat.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        formresultat.chiffre1.Text = chiffre2g
                        formresultat.chiffre2.Text = chiffre1d
                    Else
                        formresultat.chiffre1.Text = chiffre1d
                        formresultat.chiffre2.Text = chiffre2g
                    End If
                    formresultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formresultat.chiffre1.Text = chiffre2g
                        formresultat.chiffre2.Text = chiffre1d
                    Else
                        formresultat.chiffre1.Text = chiffre1d
                        formresultat.chiffre2.Text = chiffre2g
                    End If
                    formresultat.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formresultat.chiffre1.Text = chiffre2g
                        formresultat.chiffre2.Text = chiffre1d
                    Else
                        formresultat.chiffre1.Text = chiffre1d
                        formresultat.chiffre2.Text = chiffre2g
                    End If
                    formresultat.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        formresultat.chiffre3.Text = chiffre3d
                        formresultat.chiffre4.Text = chiffre1g
                        formresultat.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formresultat.chiffre3.Text = chiffre3d
                            formresultat.chiffre4.Text = chiffre1g
                        Else
                            formresultat.chiffre3.Text = chiffre1g
                            formresultat.chiffre4.Text = chiffre3d
                        End If
                        formresultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formresultat.chiffre3.Text = chiffre3d
                            formresultat.chiffre4.Text = chiffre1g
                        Else
                            formresultat.chiffre3.Text = chiffre1g
                            formresultat.chiffre4.Text = chiffre3d
                        End If
                        formresultat.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formresultat.chiffre3.Text = chiffre3d
                            formresultat.chiffre4.Text = chiffre1g
                        Else
                            formresultat.chiffre3.Text = chiffre1g
                            formresultat.chiffre4.Text = chiffre3d
                        End If
                        formresultat.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        formresultat.chiffre5.Text = chiffre4b
                        formresultat.chiffre6.Text = chiffre1h
                        formresultat.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            formresultat.chiffre5.Text = chiffre4b
                            formresultat.chiffre6.Text = chiffre1h
                        Else
                            formresultat.chiffre5.Text = chiffre1h
                            formresultat.chiffre6.Text = chiffre4b
                        End If
                        formresultat.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formresultat.chiffre5.Text = chiffre4b
                            formresultat.chiffre6.Text = chiffre1h
                        Else
                            formresultat.chiffre5.Text = chiffre1h
                            formresultat.chiffre6.Text = chiffre4b
                        End If
                        formresultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            formresultat.chiffre5.Text = chiffre4b
                            formresultat.chiffre6.Text = chiffre1h
                        Else
                            formresultat.chiffre5.Text = chiffre1h
                            formresultat.chiffre6.Text = chiffre4b
                        End If
                        formresultat.signe3.Text = ":"
                    End If
                End If

                ' Blanking of missing rows follows the same rule as before, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    formresultat.chiffre3.Text = "/"
                    formresultat.chiffre4.Text = "/"
                    formresultat.resultat2.Text = "/"
                    formresultat.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    formresultat.chiffre5.Text = "/"
                    formresultat.chiffre6.Text = "/"
                    formresultat.resultat3.Text = "/"
                    formresultat.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    formresultat.total.Text = "/"
                    formresultat.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    formresultat.m1.Text = nombrechiffre & " x"
                    formresultat.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formresultat.m3.Text = nombrechiffre & " x"
                        formresultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        formresultat.m5.Text = nombrechiffre & " x"
                        formresultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third attempt, only when neither side attempt attached. It looks for a placed odd tile
        ' above, with the release point about 53 px below its top at nearly the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: candidate at Top 100, Left 130 and release at Top 158,
                                ' Left 125 gives 158 − 100 − 53 = 5 and −5, so the tile snaps to
                                ' Top 153, Left 130.
                                If triangle12_4.Top - ctrl.Top - 53 <= 10 And triangle12_4.Top - ctrl.Top - 53 >= -10 And (triangle12_4.Left - ctrl.Left <= 10) And (triangle12_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle12_4.Top = ctrl.Top + 53
                                        triangle12_4.Left = ctrl.Left
                                        triangle12_4.Enabled = False
                                        ' trg3 gates the two side checks, this attempt's overlap
                                        ' result form and the final counter.
                                        trg3 = 1
                                    Else
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Once the tile sits below the upper tile, both side neighbours are checked. The left
            ' one's "d" value (3 or 4) gives chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_4.Left - 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour's "g" value (1 or 4) gives chiffre4g. In this attempt row 3
            ' therefore holds a side pairing, not the upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle12_4.Left + 30 = ctrl3.Left And triangle12_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third copy of the overlap guard, covering a tile that this attempt just moved.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                    triangle12_4.Enabled = True
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    triangle12_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 of this form pairs the upper neighbour's chiffre2b with chiffre1h.
            If trg3 = 1 Then
                Dim formresultat As New calculseul
                formresultat.Show()
                If operation = 1 Then
                    formresultat.chiffre1.Text = chiffre2b
                    formresultat.chiffre2.Text = chiffre1h
                    formresultat.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        formresultat.chiffre1.Text = chiffre2b
                        formresultat.chiffre2.Text = chiffre1h
                    Else
                        formresultat.chiffre1.Text = chiffre1h
                        formresultat.chiffre2.Text = chiffre2b
                    End If
                    formresultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formresultat.chiffre1.Text = chiffre2b
                        formresultat.chiffre2.Text = chiffre1h
                    Else
                        formresultat.chiffre1.Text = chiffre1h
                        formresultat.chiffre2.Text = chiffre2b
                    End If
                    formresultat.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        formresultat.chiffre1.Text = chiffre2b
                        formresultat.chiffre2.Text = chiffre1h
                    Else
                        formresultat.chiffre1.Text = chiffre1h
                        formresultat.chiffre2.Text = chiffre2b
                    End If
                    formresultat.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        formresultat.chiffre3.Text = chiffre3d
                        formresultat.chiffre4.Text = chiffre1g
                        formresultat.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formresultat.chiffre3.Text = chiffre3d
                            formresultat.chiffre4.Text = chiffre1g
                        Else
                            formresultat.chiffre3.Text = chiffre1g
                            formresultat.chiffre4.Text = chiffre3d
                        End If
                        formresultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formresultat.chiffre3.Text = chiffre3d
                            formresultat.chiffre4.Text = chiffre1g
                        Else
                            formresultat.chiffre3.Text = chiffre1g
                            formresultat.chiffre4.Text = chiffre3d
                        End If
                        formresultat.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formresultat.chiffre3.Text = chiffre3d
                            formresultat.chiffre4.Text = chiffre1g
                        Else
                            formresultat.chiffre3.Text = chiffre1g
                            formresultat.chiffre4.Text = chiffre3d
                        End If
                        formresultat.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d, using the same
                ' larger-first and random-order rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        formresultat.chiffre5.Text = chiffre4g
                        formresultat.chiffre6.Text = chiffre1d
                        formresultat.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            formresultat.chiffre5.Text = chiffre4g
                            formresultat.chiffre6.Text = chiffre1d
                        Else
                            formresultat.chiffre5.Text = chiffre1d
                            formresultat.chiffre6.Text = chiffre4g
                        End If
                        formresultat.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formresultat.chiffre5.Text = chiffre4g
                            formresultat.chiffre6.Text = chiffre1d
                        Else
                            formresultat.chiffre5.Text = chiffre1d
                            formresultat.chiffre6.Text = chiffre4g
                        End If
                        formresultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            formresultat.chiffre5.Text = chiffre4g
                            formresultat.chiffre6.Text = chiffre1d
                        Else
                            formresultat.chiffre5.Text = chiffre1d
                            formresultat.chiffre6.Text = chiffre4g
                        End If
                        formresultat.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled on trd3 and trh3, as in the other
                ' attempts.
                If trd3 = 0 Then
                    formresultat.chiffre3.Text = "/"
                    formresultat.chiffre4.Text = "/"
                    formresultat.resultat2.Text = "/"
                    formresultat.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    formresultat.chiffre5.Text = "/"
                    formresultat.chiffre6.Text = "/"
                    formresultat.resultat3.Text = "/"
                    formresultat.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    formresultat.total.Text = "/"
                    formresultat.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    formresultat.m1.Text = nombrechiffre & " x"
                    formresultat.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formresultat.m3.Text = nombrechiffre & " x"
                        formresultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        formresultat.m5.Text = nombrechiffre & " x"
                        formresultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' When no attempt attached, the tile goes back to triangle12_1's position. This covers
        ' releases over the socle1 guard and releases too far from any placed odd tile; the tile's
        ' Enabled value is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_4.Top = triangle12_1.Top
            triangle12_4.Left = triangle12_1.Left
        End If

        ' compteurtriangle counts successful placements. This line is reached with a flag set only
        ' after a form was built, since every rejection after snapping exits earlier. compteur
        ' then shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
