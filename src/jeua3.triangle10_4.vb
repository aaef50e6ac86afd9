' Handles the release of the triangle10_4 piece inside Panel1: it snaps the piece against
' triangles already placed there, then opens a calculseul form with one arithmetic exercise per
' matching edge. Three placements are tried in priority order: to the right of a placed triangle,
' to its left, then below it. Each later attempt runs only when the earlier ones did not snap.
' After a snap, the code looks for more placed neighbours on the piece's other sides, and any
' colour mismatch sends the piece back to triangle10_1's position and ends the handler. Values
' move through form-wide fields: couleur1 and chiffre are set before couleur_triangle and
' chiffrage are called, and couleur, chiffreg, chiffred and chiffreb are read afterwards.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button value 2 swaps this piece for triangle10_5 and returns before any snapping; every
    ''' other value runs the placement logic. The tr flags record which contacts matched. trg marks
    ''' the first snap of a phase, while trd and trh mark the extra contacts that fill rows 2 and 3
    ''' of the exercise form. The suffixes 1, 2 and 3 name the phase: right of, left of, or below a
    ''' placed triangle.
    ''' </summary>
    Private Sub triangle10_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_4.MouseUpEvent
        ' This return also skips the flag reset and the counter update, so a swap never counts as
        ' a placement.
        If e.button = 2 Then
            triangle10_4.Visible = False
            triangle10_5.Visible = True
            ' BringToFront puts triangle10_5 above any overlapping controls in the panel, so it is
            ' the one drawn where the two coincide.
            triangle10_5.BringToFront()
            Exit Sub
        End If
        ' Button 1 also clears _mouseDown; any other value skips only this step and still goes
        ' through placement.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are form-level fields, so they are reset at every release. The exercise
        ' forms and the final counter update read them, and stale values from an earlier drop
        ' would otherwise open a form or increment the counter again.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge values. g is its left edge, d its right edge, and h the edge that
        ' meets the b edge of a triangle 53 pixels higher. Each exercise row pairs one of them
        ' with the value read from the neighbour touching that edge.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 2
        ' Scans the names triangle1_1 to triangle61_5 with odd second indices only (1, 3, 5), 183
        ' names in all. Even indices are handled separately by the occupancy check further down.
        a = 1
        Do While a <= 61
            b = 1
            Do While b <= 5
                triangle = "triangle" & a & "_" & b
                ' Every name is compared against all direct children of Panel1, so a name with no
                ' matching control is simply skipped, and a control inside a nested container is
                ' never found.
                For Each ctrl As Control In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count, which is the state this handler gives a
                        ' piece when it snaps. The piece's top must also be higher than socle1's
                        ' top by more than triangle1_1's height. For example, with socle1.Top 400
                        ' and a height of 53, the piece needs Top below 347.
                        If ctrl.Enabled = False And triangle10_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle10_3 yields "coul10_3d". The d suffix selects the
                            ' neighbour's right edge, the one that touches this piece when it sits
                            ' to the right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before this call and couleur is read after it. The
                            ' colour is fetched for every placed triangle scanned, not only for
                            ' the one within reach.
                            couleur_triangle()
                            ' Snap test: the piece must be within 10 pixels, inclusive, of the
                            ' slot 30 pixels right of ctrl on the same top. Example: ctrl at Top
                            ' 100, Left 200 and the piece dropped at Top 106, Left 235 gives
                            ' differences 6 and 5, so the piece snaps to Top 100, Left 230.
                            If triangle10_4.Top - ctrl.Top <= 10 And triangle10_4.Top - ctrl.Top >= -10 And triangle10_4.Left - (ctrl.Left + 30) <= 10 And triangle10_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Values 3 and 4 accept a right-edge contact. The g checks accept
                                ' 2 or 4 and the b checks accept 1 or 4, so 4 is the only value
                                ' every contact accepts.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre uses the same key as couleur1, so the number and the
                                    ' colour come from the same edge of the same triangle.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage leaves the neighbour's right-edge value in
                                    ' chiffred, which is kept in chiffre2d for row 1 of the
                                    ' exercise form, paired with chiffre1g.
                                    chiffre2d = chiffred
                                    triangle10_4.Top = ctrl.Top
                                    triangle10_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The scan carries on, so
                                    ' the remaining triangles are tested against the snapped
                                    ' position.
                                    triangle10_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle10_1's
                                    ' position and the handler leaves at once, so no form opens
                                    ' and compteurtriangle is unchanged.
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

                b = b + 2
            Loop
            a = a + 1
        Loop

        ' Once snapped right of a triangle, the piece looks for a placed triangle exactly 30
        ' pixels further right on the same row. Exact equality works here because the snap has
        ' just put the piece on grid coordinates.
        If trg1 = 1 Then
            c = 1
            Do While c <= 61
                d = 1
                Do While d <= 5
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 As Control In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix picks that neighbour's left edge, which faces this
                                ' piece's right edge, chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle10_4.Left + 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for row 2 of the exercise form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike a rejection in the first scan, this one also
                                        ' re-enables the piece, undoing the Enabled = False set
                                        ' when it snapped.
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        triangle10_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If

        ' Third contact: a placed triangle 53 pixels higher at the same left, whose b edge faces
        ' this piece's h edge.
        If trg1 = 1 Then
            f = 1
            Do While f <= 61
                g = 1
                Do While g <= 5
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 As Control In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with the piece snapped at Top 153, Left 230, the
                                ' triangle checked is one at Top 100, Left 230.
                                If triangle10_4.Top - 53 = ctrl3.Top And triangle10_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written in phase 2. Only the current
                                        ' phase's trh flag decides whether the value is shown.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        triangle10_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If

        ' Occupancy check on the even-numbered triangles (second index 2, 4, 6). If a placed one
        ' already sits at exactly this position, the piece is sent back. It runs whether or not
        ' phase 1 snapped, and the name test stops the piece matching itself, since triangle10_4
        ' belongs to this set.
        h = 1
        Do While h <= 61
            i = 2
            Do While i <= 6
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 As Control In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                ' Re-enabling before leaving keeps the piece draggable after it
                                ' has been moved back.
                                triangle10_4.Enabled = True
                                triangle10_4.Top = triangle10_1.Top
                                triangle10_4.Left = triangle10_1.Left
                                triangle10_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

                i = i + 2
            Loop
            h = h + 1
        Loop

        ' One calculseul form is built per successful snap. Row 1 pairs the left neighbour's right
        ' value with chiffre1g, row 2 the right neighbour's left value with chiffre1d, and row 3
        ' the upper triangle's b value with chiffre1h.
        If trg1 = 1 Then
            Dim calculer1 As New calculseul
            calculer1.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the row's operand and sign labels untouched.
            If operation = 1 Then
                calculer1.chiffre1.Text = chiffre2d
                calculer1.chiffre2.Text = chiffre1g
                calculer1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger operand is shown first. For example, chiffre2d 3
                ' against chiffre1g 7 gives 7 - 3.
                If chiffre2d > chiffre1g Then
                    calculer1.chiffre1.Text = chiffre2d
                    calculer1.chiffre2.Text = chiffre1g
                Else
                    calculer1.chiffre1.Text = chiffre1g
                    calculer1.chiffre2.Text = chiffre2d
                End If
                calculer1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds Rnd, which returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1
                ' or 2. That picks which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculer1.chiffre1.Text = chiffre2d
                    calculer1.chiffre2.Text = chiffre1g
                Else
                    calculer1.chiffre1.Text = chiffre1g
                    calculer1.chiffre2.Text = chiffre2d
                End If
                calculer1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    calculer1.chiffre1.Text = chiffre2d
                    calculer1.chiffre2.Text = chiffre1g
                Else
                    calculer1.chiffre1.Text = chiffre1g
                    calculer1.chiffre2.Text = chiffre2d
                End If
                calculer1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour matched; otherwise the block at the end
            ' fills it with "/".
            If trd1 = 1 Then
                If operation = 1 Then
                    calculer1.chiffre3.Text = chiffre3g
                    calculer1.chiffre4.Text = chiffre1d
                    calculer1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculer1.chiffre3.Text = chiffre3g
                        calculer1.chiffre4.Text = chiffre1d
                    Else
                        calculer1.chiffre3.Text = chiffre1d
                        calculer1.chiffre4.Text = chiffre3g
                    End If
                    calculer1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer1.chiffre3.Text = chiffre3g
                        calculer1.chiffre4.Text = chiffre1d
                    Else
                        calculer1.chiffre3.Text = chiffre1d
                        calculer1.chiffre4.Text = chiffre3g
                    End If
                    calculer1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculer1.chiffre3.Text = chiffre3g
                        calculer1.chiffre4.Text = chiffre1d
                    Else
                        calculer1.chiffre3.Text = chiffre1d
                        calculer1.chiffre4.Text = chiffre3g
                    End If
                    calculer1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the upper triangle matched; its b value pairs with this
            ' piece's h value.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculer1.chiffre5.Text = chiffre4b
                    calculer1.chiffre6.Text = chiffre1h
                    calculer1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculer1.chiffre5.Text = chiffre4b
                        calculer1.chiffre6.Text = chiffre1h
                    Else
                        calculer1.chiffre5.Text = chiffre1h
                        calculer1.chiffre6.Text = chiffre4b
                    End If
                    calculer1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer1.chiffre5.Text = chiffre4b
                        calculer1.chiffre6.Text = chiffre1h
                    Else
                        calculer1.chiffre5.Text = chiffre1h
                        calculer1.chiffre6.Text = chiffre4b
                    End If
                    calculer1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculer1.chiffre5.Text = chiffre4b
                        calculer1.chiffre6.Text = chiffre1h
                    Else
                        calculer1.chiffre5.Text = chiffre1h
                        calculer1.chiffre6.Text = chiffre4b
                    End If
                    calculer1.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" and its answer box is disabled, so it
            ' takes no input.
            If trd1 = 0 Then
                calculer1.chiffre3.Text = "/"
                calculer1.chiffre4.Text = "/"
                calculer1.resultat2.Text = "/"
                calculer1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculer1.chiffre5.Text = "/"
                calculer1.chiffre6.Text = "/"
                calculer1.resultat3.Text = "/"
                calculer1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are empty, leaving the single row 1
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculer1.total.Text = "/"
                calculer1.total.Enabled = False
            End If
            ' With chiffremultiple equal to 1, each operand of an active row gets a label made of
            ' nombrechiffre followed by " x". Rows shown as "/" keep their m labels as they are.
            If chiffremultiple = 1 Then
                calculer1.m1.Text = nombrechiffre & " x"
                calculer1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculer1.m3.Text = nombrechiffre & " x"
                    calculer1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculer1.m5.Text = nombrechiffre & " x"
                    calculer1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Phase 2 runs only when phase 1 did not snap. It tries to place the piece in the slot 30
        ' pixels left of a placed triangle.
        If trg1 = 0 Then
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The g edge of ctrl is its left side, which faces this piece's
                                ' right edge, chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Top 100, Left 200 and the piece dropped at Top
                                ' 95, Left 178 gives differences -5 and 8, so the piece snaps to
                                ' Top 100, Left 170.
                                If triangle10_4.Top - ctrl.Top <= 10 And triangle10_4.Top - ctrl.Top >= -10 And triangle10_4.Left - (ctrl.Left - 30) <= 10 And triangle10_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_4.Top = ctrl.Top
                                        triangle10_4.Left = ctrl.Left - 30
                                        triangle10_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not reset at the
                                        ' start of the handler.
                                        gauche = 1
                                    Else
                                        ' This rejection leaves the piece enabled unless an
                                        ' earlier triangle in this scan already snapped it.
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' Now the piece's other side: a placed triangle exactly 30 pixels to the left, whose
            ' right edge d meets chiffre1g.
            If trg2 = 1 Then
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 As Control In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle10_4.Left - 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept for row 2 of this phase's form, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Re-enabled because the piece was disabled when it
                                            ' snapped in this phase.
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If

            ' Same upper contact as in phase 1: a triangle 53 pixels above whose b edge meets
            ' chiffre1h.
            If trg2 = 1 Then
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle10_4.Top - 53 = ctrl3.Top And triangle10_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' Same occupancy check as after phase 1, repeated at the position reached in this
            ' phase.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                    triangle10_4.Enabled = True
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    triangle10_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' Rows for this phase: chiffre2g pairs with chiffre1d, the left neighbour's chiffre3d
            ' with chiffre1g, and the upper triangle's chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculer2 As New calculseul
                calculer2.Show()
                If operation = 1 Then
                    calculer2.chiffre1.Text = chiffre2g
                    calculer2.chiffre2.Text = chiffre1d
                    calculer2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = ":"
                End If
                ' Row 2 here comes from the left neighbour, since the right side is already taken
                ' by the snap target.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculer2.chiffre3.Text = chiffre3d
                        calculer2.chiffre4.Text = chiffre1g
                        calculer2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the upper triangle, as in phase 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculer2.chiffre5.Text = chiffre4b
                        calculer2.chiffre6.Text = chiffre1h
                        calculer2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = ":"
                    End If
                End If
                ' The same "/" filling and disabling rules as phase 1 apply to this phase's form.
                If trd2 = 0 Then
                    calculer2.chiffre3.Text = "/"
                    calculer2.chiffre4.Text = "/"
                    calculer2.resultat2.Text = "/"
                    calculer2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculer2.chiffre5.Text = "/"
                    calculer2.chiffre6.Text = "/"
                    calculer2.resultat3.Text = "/"
                    calculer2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculer2.total.Text = "/"
                    calculer2.total.Enabled = False
                End If

                ' Prefix labels are added only to rows that hold values.
                If chiffremultiple = 1 Then
                    calculer2.m1.Text = nombrechiffre & " x"
                    calculer2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculer2.m3.Text = nombrechiffre & " x"
                        calculer2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculer2.m5.Text = nombrechiffre & " x"
                        calculer2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' Phase 3 runs only when neither side snap happened. It tries to place the piece directly
        ' below a placed triangle: 53 pixels lower, at the same left.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The b edge of the upper triangle meets this piece's h edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53 is subtracted before the tolerance test. Example: ctrl at
                                ' Top 100, Left 200 and the piece at Top 150, Left 195 gives -3
                                ' and -5, so the piece snaps to Top 153, Left 200.
                                If triangle10_4.Top - ctrl.Top - 53 <= 10 And triangle10_4.Top - ctrl.Top - 53 >= -10 And triangle10_4.Left - ctrl.Left <= 10 And triangle10_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for row 1, paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle10_4.Top = ctrl.Top + 53
                                        triangle10_4.Left = ctrl.Left
                                        triangle10_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' With the upper contact made, the side neighbours are checked: first the left one
            ' through its d edge (trd3), then the right one through its g edge (trh3).
            If trg3 = 1 Then
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 As Control In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle10_4.Left - 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If

            ' In this phase, row 3 holds the right neighbour. In phases 1 and 2 it holds the upper
            ' contact.
            If trg3 = 1 Then
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle10_4.Left + 30 = ctrl3.Left And triangle10_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is written only here and read only in this
                                            ' phase's form.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' Same occupancy check, applied to the phase 3 position.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                    triangle10_4.Enabled = True
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    triangle10_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' Rows for this phase: chiffre2b pairs with chiffre1h, the left neighbour's chiffre3d
            ' with chiffre1g, and the right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculer3 As New calculseul
                calculer3.Show()
                If operation = 1 Then
                    calculer3.chiffre1.Text = chiffre2b
                    calculer3.chiffre2.Text = chiffre1h
                    calculer3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = ":"
                End If
                ' Row 2 uses the left neighbour found through its d edge.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculer3.chiffre3.Text = chiffre3d
                        calculer3.chiffre4.Text = chiffre1g
                        calculer3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the right neighbour found through its g edge.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculer3.chiffre5.Text = chiffre4g
                        calculer3.chiffre6.Text = chiffre1d
                        calculer3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = ":"
                    End If
                End If
                ' The same "/" rules as the other phases apply to this form.
                If trd3 = 0 Then
                    calculer3.chiffre3.Text = "/"
                    calculer3.chiffre4.Text = "/"
                    calculer3.resultat2.Text = "/"
                    calculer3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculer3.chiffre5.Text = "/"
                    calculer3.chiffre6.Text = "/"
                    calculer3.resultat3.Text = "/"
                    calculer3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculer3.total.Text = "/"
                    calculer3.total.Enabled = False
                End If

                ' Prefix labels are added only to rows that hold values.
                If chiffremultiple = 1 Then
                    calculer3.m1.Text = nombrechiffre & " x"
                    calculer3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculer3.m3.Text = nombrechiffre & " x"
                        calculer3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculer3.m5.Text = nombrechiffre & " x"
                        calculer3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No phase snapped, so the piece returns to triangle10_1's position. It was never disabled
        ' here, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_4.Top = triangle10_1.Top
            triangle10_4.Left = triangle10_1.Left
        End If
        ' At most one trg flag can be 1, because each later phase runs only when the earlier ones
        ' are 0. One release therefore adds at most 1 to compteurtriangle, shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
