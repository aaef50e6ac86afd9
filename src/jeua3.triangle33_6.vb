' Handles the release of the draggable triangle33_6 picture on Panel1: a button value of 2 swaps
' it for triangle33_1, and any other release tries to lock it beside a placed (disabled) triangle
' and build an arithmetic exercise from the touching edges. Three placement attempts run in order,
' with the placed piece to its left, to its right, or above it, and each later attempt runs only
' when the earlier flags stayed 0. After a snap the two other edges are tested against exact
' neighbour positions, and an edge whose couleur value does not fit sends the piece back to
' triangle33_1's position and ends the handler. On success a new calculseul form gets one row per
' matched edge, driven by the shared operation, chiffremultiple and nombrechiffre values, and the
' shared compteurtriangle counter rises by one.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Placed pieces are recognised throughout this handler only by Enabled = False, and all
    ''' geometry uses fixed offsets: 30 pixels between side neighbours and 53 pixels between a piece
    ''' and the one above it.
    ''' </summary>
    Private Sub triangle33_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_6.MouseUpEvent
        ' A button value of 2 skips all placement logic; triangle33_1 is shown and brought to the
        ' front so it is drawn over overlapping pictures.
        If e.button = 2 Then
            triangle33_6.Visible = False
            triangle33_1.Visible = True
            triangle33_1.BringToFront()
            ' Leaving here means no flag, form or counter is touched for this release.
            Exit Sub
        End If
        ' Only a value of 1 clears _mouseDown, but the placement logic below runs for every button
        ' value other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags must start at 0 on each release: trg1, trg2 and trg3 record which snap attempt
        ' succeeded, and the trd and trh flags record whether that attempt's second and third
        ' edges found a fitting neighbour. Every later block reads only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values this piece contributes to the exercise rows: chiffre1g and chiffre1d are 9,
        ' chiffre1h is 6. Each is paired with a neighbour's number when calculseul is filled.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 6
        ' First attempt: the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only,
        ' 183 names in all, are built and each one is looked up by walking Panel1.Controls.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' Names outside this range or with even suffixes are never considered as snap
                ' targets in this scan.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. The drop must also be higher
                        ' than socle1's top by at least triangle1_1's height; a lower drop never
                        ' snaps in this attempt.
                        If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives couleur1 = "coul12_3d". couleur_triangle() then
                            ' runs on that name, and the couleur value read afterwards decides
                            ' acceptance.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: within 10 pixels either way of the spot 30 pixels right
                            ' of the placed piece, at the same Top. Example: placed piece at Left
                            ' 100, Top 200, drop at Left 135, Top 195 gives 135 - 130 = 5 and 195
                            ' - 200 = -5, both in range, so the piece snaps to Left 130, Top 200.
                            If triangle33_6.Top - ctrl.Top <= 10 And triangle33_6.Top - ctrl.Top >= -10 And triangle33_6.Left - (ctrl.Left + 30) <= 10 And triangle33_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur 1 or 4 accepts the touching edge. Any other value sends
                                ' the piece back to triangle33_1's position and leaves before any
                                ' form or counter is touched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read right after chiffrage() runs on the name in
                                    ' chiffre. Here it becomes chiffre2d, the neighbour operand of
                                    ' the first calculseul row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece now sits on exact coordinates, which the
                                    ' exact-equality neighbour tests below depend on.
                                    triangle33_6.Top = ctrl.Top
                                    triangle33_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The overlap scans below
                                    ' skip triangle33_6 by name for that reason.
                                    triangle33_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second edge of the first attempt: a placed piece exactly 30 pixels further right at the
        ' same Top. No tolerance is applied, because the piece was already snapped.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix follows direction: "d" is read for a piece on the
                                ' left, "g" for one on the right and "b" for one above.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle33_6.Left + 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then
                                    ' couleur 2 or 4 accepts. Otherwise Enabled goes back to True,
                                    ' since the snap above disabled the piece, and it returns to
                                    ' triangle33_1's position.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        triangle33_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third edge: a placed piece exactly 53 pixels higher at the same Left. couleur 3 or 4
        ' accepts it, and its number goes to chiffre4b with trh1 set.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact match on both coordinates; a neighbour off by one pixel is
                                ' simply not counted, and its row later shows "/".
                                If triangle33_6.Top - 53 = ctrl3.Top And triangle33_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        triangle33_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the even suffixes 2, 4 and 6. A placed piece with exactly the same
        ' Top and Left means the spot is taken, so this piece is re-enabled and sent back. It runs
        ' whether or not trg1 was set, so an exact hit here also stops the second and third
        ' attempts.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle33_6 has an even suffix and is disabled after a snap.
                            ' Without the name test it would always match itself and be rejected.
                            If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                triangle33_6.Enabled = True
                                triangle33_6.Top = triangle33_1.Top
                                triangle33_6.Left = triangle33_1.Left
                                triangle33_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown for each successful snap. Row 1 always pairs
        ' the placed neighbour's chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim cal As New calculseul
            cal.Show()
            ' operation 1 to 4 picks the sign and operand order. Any other value leaves row 1's
            ' fields unset by this code.
            If operation = 1 Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the value that compares greater goes first; on a
                ' tie chiffre1g goes first. Example: chiffre2d = 4, chiffre1g = 9 gives "9 - 4".
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2.
                ' This is a coin flip for the order of the factors. Randomize() reseeds from the
                ' system timer before each flip.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If

                ' Division uses the same larger-first order as subtraction, so the first operand
                ' is the one that compares greater.
                cal.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same order
            ' rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If

                    cal.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    cal.chiffre5.Text = chiffre4b
                    cal.chiffre6.Text = chiffre1h
                    cal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If

                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If

                    cal.signe3.Text = ":"
                End If
            End If
            ' A row without a matching neighbour is filled with "/" and its result box is
            ' disabled, so only matched rows can be answered.
            If trd1 = 0 Then
                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If
            ' When both extra rows are missing, the total box is disabled too, leaving row 1 as
            ' the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled row's operands are prefixed with nombrechiffre
            ' & " x". Rows shown as "/" get no prefix.
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " x"
                cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " x"
                    cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " x"
                    cal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when the first did not snap. The placed piece is now on the
        ' right, so the window is centred 30 pixels left of it and its "g" name is read with
        ' couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: placed piece at Left 100, Top 200, drop at Left 62, Top
                                ' 208 gives 62 - 70 = -8 and 208 - 200 = 8, both within 10, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle33_6.Top - ctrl.Top <= 10 And triangle33_6.Top - ctrl.Top >= -10 And triangle33_6.Left - (ctrl.Left - 30) <= 10 And triangle33_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes row 1's neighbour operand and is
                                        ' paired later with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle33_6.Top = ctrl.Top
                                        triangle33_6.Left = ctrl.Left - 30
                                        triangle33_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt, and nothing else in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mirror of the first attempt's second edge: the other side neighbour must sit exactly
            ' 30 pixels to the left. It is read through its "d" name with couleur 1 or 4, and its
            ' number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_6.Left - 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour check, the same as in the first attempt; it reuses chiffre4b and
            ' sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle33_6.Top - 53 = ctrl3.Top And triangle33_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first attempt, applied to the position the second
            ' attempt may have set.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                    triangle33_6.Enabled = True
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    triangle33_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the second attempt: chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. Signs, order rules and "/" filling follow the first
            ' attempt.
            If trg2 = 1 Then
                Dim cal As New calculseul
                cal.Show()
                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2g
                    cal.chiffre2.Text = chiffre1d
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If

                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If

                    cal.signe1.Text = ":"
                End If

                ' Row 2 uses chiffre3d from the left neighbour found after the snap, paired with
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If

                        cal.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h
                        Else
                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h
                        Else
                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b
                        End If

                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h
                        Else
                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b
                        End If

                        cal.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If
                ' The prefix rule depends on trd2 and trh2 here, so it matches the rows actually
                ' filled in this attempt.
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x"
                    cal.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cal.m3.Text = nombrechiffre & " x"
                        cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal.m5.Text = nombrechiffre & " x"
                        cal.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third attempt, reached only when neither side attempt snapped. The placed piece is
        ' above, so the window is centred 53 pixels below its Top at the same Left, and it is read
        ' through its "b" name with couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: placed piece at Left 100, Top 100, drop at Left 104,
                                ' Top 160 gives 160 - 100 - 53 = 7 and 104 - 100 = 4, so the piece
                                ' snaps to Top 153, Left 100.
                                If triangle33_6.Top - ctrl.Top - 53 <= 10 And triangle33_6.Top - ctrl.Top - 53 >= -10 And triangle33_6.Left - ctrl.Left <= 10 And triangle33_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping 53 pixels under the placed piece gives the
                                        ' exact coordinates that the side checks below compare
                                        ' against.
                                        triangle33_6.Top = ctrl.Top + 53
                                        triangle33_6.Left = ctrl.Left
                                        triangle33_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece under its upper neighbour, the side neighbours are checked at exact
            ' offsets. The one 30 pixels to the left is read via "d" and sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_6.Left - 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The one 30 pixels to the right is read via "g" with couleur 2 or 4, and sets
            ' chiffre4g and trh3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle33_6.Left + 30 = ctrl3.Left And triangle33_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check again, this time for the position the third attempt set.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                    triangle33_6.Enabled = True
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    triangle33_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the third attempt: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim cal As New calculseul
                cal.Show()
                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2b
                    cal.chiffre2.Text = chiffre1h
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h
                    Else
                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b
                    End If

                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h
                    Else
                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b
                    End If

                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h
                    Else
                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b
                    End If

                    cal.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If

                        cal.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre5.Text = chiffre4g
                        cal.chiffre6.Text = chiffre1d
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d
                        Else
                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d
                        Else
                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d
                        Else
                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g
                        End If
                        cal.signe3.Text = ":"
                    End If

                End If
                ' Missing side rows are filled with "/" and disabled, as in the other attempts.
                If trd3 = 0 Then
                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x"
                    cal.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cal.m3.Text = nombrechiffre & " x"
                        cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal.m5.Text = nombrechiffre & " x"
                        cal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the piece goes back to triangle33_1's position and the counter is
        ' left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_6.Top = triangle33_1.Top
            triangle33_6.Left = triangle33_1.Left
        End If
        ' Each attempt runs only when the earlier flags are 0, so at most one trg flag is 1.
        ' compteurtriangle therefore rises by exactly one per successful placement and is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
