' Handles the drop of the triangle35_4 piece on a board of triangle picture controls inside
' Panel1. It snaps the piece beside an already placed piece when the touching edge colours agree,
' and otherwise sends it back to where triangle35_1 sits. The mouse-up handler tries three
' attachments in turn: to the right of a placed piece, to its left, then directly under it. Each
' success snaps and disables the piece, then looks for placed pieces touching its other two edges,
' reading their edge colours and numbers through couleur_triangle and chiffrage via the shared
' fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreb. An accepted drop opens a
' calculseul form with one arithmetic row per touching edge and raises the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle35_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_4.MouseUpEvent
        ' Button value 2 (the right button in the usual VB mouse convention) swaps this piece for
        ' triangle35_5. That piece is brought to the front of the z-order so it shows over its
        ' neighbours, and no placement is attempted.
        If e.button = 2 Then
            triangle35_4.Visible = False
            triangle35_5.Visible = True
            triangle35_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. The placement search below still runs for any
        ' button other than the right one.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These flags are class fields, so all nine are reset on every drop. Left-over values from
        ' a previous drop would otherwise open a form or fill rows for neighbours that are not
        ' there.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece, as the pairings in the form blocks show. chiffre1g is
        ' paired with the number of a placed piece on its left, chiffre1d with one on its right,
        ' and chiffre1h with the placed piece 53 px above it.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1h = 9

        ' First attempt: attach to the right of a placed piece. Only names triangle<a>_<b> with a
        ' from 1 to 61 and odd b are tried. Each name is found by scanning every control in
        ' Panel1, so this is 183 names times the panel's control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A piece counts as placed when it is disabled. Snapping is only
                        ' considered while this piece's top is higher than socle1's top minus
                        ' triangle1_1's height. Lower drops never snap and end up at the return
                        ' step near the end of the handler.
                        If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d". couleur_triangle is called with this
                            ' name in couleur1, and its result is read back from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts when this piece is within 10 px, both vertically and
                            ' horizontally, of the slot 30 px right of the placed piece. Example:
                            ' placed piece at Left 100, Top 200 and a drop at Left 137, Top 195.
                            ' That gives 137 - 130 = 7 and 195 - 200 = -5, both inside the window,
                            ' so the piece snaps to Left 130, Top 200.
                            If triangle35_4.Top - ctrl.Top <= 10 And triangle35_4.Top - ctrl.Top >= -10 And triangle35_4.Left - (ctrl.Left + 30) <= 10 And triangle35_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Accepted colours depend on the edge letter: d edges take 3 or 4,
                                ' g edges take 1 or 4, b edges take 2 or 4. So 4 matches every
                                ' edge tested in this handler.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is used the same way as couleur_triangle: the name
                                    ' goes in chiffre, and the number of a d edge is read back
                                    ' from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters because the neighbour
                                    ' tests that follow compare positions with strict equality.
                                    ' Disabling the piece marks it as placed for later drops.
                                    triangle35_4.Top = ctrl.Top
                                    triangle35_4.Left = ctrl.Left + 30
                                    triangle35_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour inside the window rejects the drop outright.
                                    ' The piece returns to triangle35_1's position and the handler
                                    ' stops, so no form opens and the counter stays unchanged.
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' With the piece snapped, look for a placed piece exactly 30 px to its right on the same
        ' row. No tolerance is needed because this piece's position was just set exactly.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' That piece's g edge faces this one, so it must have colour 1 or
                                ' 4. Its number becomes chiffre3g, which row 2 later pairs with
                                ' chiffre1d.
                                If triangle35_4.Left + 30 = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatching right neighbour undoes the snap. The piece
                                        ' goes back to triangle35_1's position and is re-enabled,
                                        ' because the snap disabled it and it must be draggable
                                        ' again.
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        triangle35_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Next, a placed piece exactly 53 px above on the same column. Its b edge must have colour
        ' 2 or 4, and its number goes to chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle35_4.Top - 53 = ctrl3.Top And triangle35_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same undo as for the right neighbour: return to
                                        ' triangle35_1's position, re-enable and stop.
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        triangle35_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Occupancy check against the even-numbered names (b = 2, 4, 6). If a placed one already
        ' sits at exactly this position, the drop is undone. triangle35_4 is itself in this set
        ' and is disabled after a snap, so its own name is excluded; otherwise every snap would
        ' reject itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                ' Re-enabled because the snap above may have disabled the piece.
                                triangle35_4.Enabled = True
                                triangle35_4.Top = triangle35_1.Top
                                triangle35_4.Left = triangle35_1.Left
                                triangle35_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' A successful right-side attachment opens a new calculseul exercise form. Row 1 pairs the
        ' left placed piece's chiffre2d with chiffre1g. Row 2 pairs the right neighbour's
        ' chiffre3g with chiffre1d. Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
        ' Timer2 is started and valide set to "1" whenever a form opens.
        If trg1 = 1 Then
            Dim p As New calculseul
            p.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign used on every row: 1 gives "+", 2 gives "-", 3 gives "x"
            ' and 4 gives ":". Any other value leaves the operand and sign boxes as the form
            ' created them.
            If operation = 1 Then
                p.chiffre1.Text = chiffre2d
                p.chiffre2.Text = chiffre1g
                p.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. Example: chiffre2d = 2 and chiffre1g = 3 give "3 - 2". Equal numbers
                ' take the Else branch, which yields the same text.
                If chiffre2d > (chiffre1g) Then
                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else
                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If
                p.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance. This decides the factor order for multiplication.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else
                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If

                p.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first. Example: 3 and 9 become "9 : 3".
                If chiffre2d > (chiffre1g) Then
                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else
                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If
                p.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right neighbour was accepted. It uses the same
            ' per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    p.chiffre3.Text = chiffre3g
                    p.chiffre4.Text = chiffre1d
                    p.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > (chiffre1d) Then
                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else
                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If
                    p.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else
                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If
                    p.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > (chiffre1d) Then
                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else
                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If
                    p.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when an upper neighbour was accepted, pairing chiffre4b with
            ' chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    p.chiffre5.Text = chiffre4b
                    p.chiffre6.Text = chiffre1h
                    p.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else
                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If
                    p.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else
                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If
                    p.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else
                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If
                    p.signe3.Text = ":"
                End If
            End If


            ' Rows without a neighbour show "/" in both operands and the answer, and the answer
            ' box is disabled.
            If trd1 = 0 Then
                p.chiffre3.Text = "/"
                p.chiffre4.Text = "/"
                p.resultat2.Text = "/"
                p.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                p.chiffre5.Text = "/"
                p.chiffre6.Text = "/"
                p.resultat3.Text = "/"
                p.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total box is disabled too, leaving a single
            ' exercise on the form.
            If trd1 = 0 And trh1 = 0 Then
                p.total.Text = "/"
                p.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand label gets nombrechiffre followed by "
            ' x". Rows 2 and 3 get it only if their neighbour exists. Example: nombrechiffre = 5
            ' shows "5 x" in m1 and m2.
            If chiffremultiple = 1 Then
                p.m1.Text = nombrechiffre & " x"
                p.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    p.m3.Text = nombrechiffre & " x"
                    p.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    p.m5.Text = nombrechiffre & " x"
                    p.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when nothing attached on the right: attach to the left of a
        ' placed piece. This piece then sits 30 px left of it and faces its g edge, which needs
        ' colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 px window, now centred on ctrl.Left - 30. Example:
                                ' placed piece at Left 130 and a drop at Left 95. That gives 95 -
                                ' 100 = -5, so the piece snaps to Left 100.
                                If triangle35_4.Top - ctrl.Top <= 10 And triangle35_4.Top - ctrl.Top >= -10 And triangle35_4.Left - (ctrl.Left - 30) <= 10 And triangle35_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_4.Top = ctrl.Top
                                        triangle35_4.Left = ctrl.Left - 30
                                        triangle35_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not reset at the
                                        ' start of the handler.
                                        gauche = 1

                                    Else
                                        ' Wrong colour inside the window: return to triangle35_1's
                                        ' position and stop without opening a form.
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Snapped on the left: look for a placed piece exactly 30 px further left. Its d edge
            ' faces this piece and needs colour 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_4.Left - 30 = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The snap disabled the piece, so a mismatching
                                            ' neighbour re-enables it as well as sending it back.
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour test is identical to the one in the first attempt and also
            ' writes chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle35_4.Top - 53 = ctrl3.Top And triangle35_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same occupancy check as after the first attempt, applied to the slot chosen on the
            ' left. It again excludes this piece's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                    triangle35_4.Enabled = True
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    triangle35_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Form for a left-side attachment. Row 1 pairs the placed piece on the right
            ' (chiffre2g) with chiffre1d. Row 2 pairs the left neighbour's chiffre3d with
            ' chiffre1g. Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim q As New calculseul
                q.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    q.chiffre1.Text = chiffre2g
                    q.chiffre2.Text = chiffre1d
                    q.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger number first for subtraction. Example: chiffre2g = 6 and chiffre1d =
                    ' 4 give "6 - 4".
                    If chiffre2g > (chiffre1d) Then
                        q.chiffre1.Text = chiffre2g
                        q.chiffre2.Text = chiffre1d
                    Else
                        q.chiffre1.Text = chiffre1d
                        q.chiffre2.Text = chiffre2g
                    End If
                    q.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Int(2 * Rnd() + 1) is 1 or 2, giving a random factor order as in the first
                    ' form.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        q.chiffre1.Text = chiffre2g
                        q.chiffre2.Text = chiffre1d
                    Else
                        q.chiffre1.Text = chiffre1d
                        q.chiffre2.Text = chiffre2g
                    End If

                    q.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division keeps the same larger-first order as subtraction.
                    If chiffre2g > (chiffre1d) Then
                        q.chiffre1.Text = chiffre2g
                        q.chiffre2.Text = chiffre1d
                    Else
                        q.chiffre1.Text = chiffre1d
                        q.chiffre2.Text = chiffre2g
                    End If
                    q.signe1.Text = ":"
                End If
                ' Row 2 comes from the left neighbour found in this attempt. Its d number meets
                ' chiffre1g, mirroring the first attempt's right neighbour.
                If trd2 = 1 Then
                    If operation = 1 Then
                        q.chiffre3.Text = chiffre3d
                        q.chiffre4.Text = chiffre1g
                        q.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > (chiffre1g) Then
                            q.chiffre3.Text = chiffre3d
                            q.chiffre4.Text = chiffre1g
                        Else
                            q.chiffre3.Text = chiffre1g
                            q.chiffre4.Text = chiffre3d
                        End If
                        q.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            q.chiffre3.Text = chiffre3d
                            q.chiffre4.Text = chiffre1g
                        Else
                            q.chiffre3.Text = chiffre1g
                            q.chiffre4.Text = chiffre3d
                        End If
                        q.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > (chiffre1g) Then
                            q.chiffre3.Text = chiffre3d
                            q.chiffre4.Text = chiffre1g
                        Else
                            q.chiffre3.Text = chiffre1g
                            q.chiffre4.Text = chiffre3d
                        End If
                        q.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again pairs the upper neighbour's chiffre4b with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        q.chiffre5.Text = chiffre4b
                        q.chiffre6.Text = chiffre1h
                        q.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            q.chiffre5.Text = chiffre4b
                            q.chiffre6.Text = chiffre1h
                        Else
                            q.chiffre5.Text = chiffre1h
                            q.chiffre6.Text = chiffre4b
                        End If
                        q.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            q.chiffre5.Text = chiffre4b
                            q.chiffre6.Text = chiffre1h
                        Else
                            q.chiffre5.Text = chiffre1h
                            q.chiffre6.Text = chiffre4b
                        End If
                        q.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            q.chiffre5.Text = chiffre4b
                            q.chiffre6.Text = chiffre1h
                        Else
                            q.chiffre5.Text = chiffre1h
                            q.chiffre6.Text = chiffre4b
                        End If
                        q.signe3.Text = ":"
                    End If
                End If


                ' Missing neighbours blank their rows with "/" and disable the answer boxes. With
                ' no extra rows, the total box is disabled too.
                If trd2 = 0 Then
                    q.chiffre3.Text = "/"
                    q.chiffre4.Text = "/"
                    q.resultat2.Text = "/"
                    q.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    q.chiffre5.Text = "/"
                    q.chiffre6.Text = "/"
                    q.resultat3.Text = "/"
                    q.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    q.total.Text = "/"
                    q.total.Enabled = False
                End If
                ' Same multiplier prefix rule as the first form, limited to the rows in use.
                If chiffremultiple = 1 Then
                    q.m1.Text = nombrechiffre & " x"
                    q.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        q.m3.Text = nombrechiffre & " x"
                        q.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        q.m5.Text = nombrechiffre & " x"
                        q.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, reached only when neither side attachment worked: attach directly under a
        ' placed piece. This piece sits 53 px below it and faces its b edge, which needs colour 2
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same rule as before: a candidate must be disabled, and the drop must
                            ' lie above socle1 by more than triangle1_1's height.
                            If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is ±10 px around ctrl.Top + 53 and ctrl.Left.
                                ' Example: placed piece at Top 100, Left 40 and a drop at Top 160,
                                ' Left 45. That gives 160 - 100 - 53 = 7 and 45 - 40 = 5, so the
                                ' piece snaps to Top 153, Left 40.
                                If triangle35_4.Top - ctrl.Top - 53 <= 10 And triangle35_4.Top - ctrl.Top - 53 >= -10 And triangle35_4.Left - ctrl.Left <= 10 And triangle35_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle35_4.Top = ctrl.Top + 53
                                        triangle35_4.Left = ctrl.Left
                                        triangle35_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' Wrong colour: return to triangle35_1's position and
                                        ' abandon the drop.
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Under a piece, the side neighbours are checked instead of one above. First comes a
            ' placed piece exactly 30 px to the left, whose d edge (colour 3 or 4) supplies
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_4.Left - 30 = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then comes a placed piece exactly 30 px to the right, whose g edge (colour 1 or 4)
            ' supplies chiffre4g. This result uses the trh3 flag and form row 3, not an upper
            ' neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_4.Left + 30 = ctrl3.Left And triangle35_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            ' Mismatch after the snap: send the piece back,
                                            ' re-enable it and stop.
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy check for the slot under the placed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                    triangle35_4.Enabled = True
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    triangle35_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Form for an attachment below. Row 1 pairs the upper piece's chiffre2b with
            ' chiffre1h. Row 2 pairs the left neighbour's chiffre3d with chiffre1g. Row 3 pairs
            ' the right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim r As New calculseul
                r.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    r.chiffre1.Text = chiffre2b
                    r.chiffre2.Text = chiffre1h
                    r.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger number first. Example: chiffre2b = 5 and chiffre1h = 9 give "9 - 5".
                    If chiffre2b > (chiffre1h) Then
                        r.chiffre1.Text = chiffre2b
                        r.chiffre2.Text = chiffre1h
                    Else
                        r.chiffre1.Text = chiffre1h
                        r.chiffre2.Text = chiffre2b
                    End If
                    r.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Random factor order, 1 or 2, as in the other forms.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        r.chiffre1.Text = chiffre2b
                        r.chiffre2.Text = chiffre1h
                    Else
                        r.chiffre1.Text = chiffre1h
                        r.chiffre2.Text = chiffre2b
                    End If
                    r.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > (chiffre1h) Then
                        r.chiffre1.Text = chiffre2b
                        r.chiffre2.Text = chiffre1h
                    Else
                        r.chiffre1.Text = chiffre1h
                        r.chiffre2.Text = chiffre2b
                    End If
                    r.signe1.Text = ":"
                End If
                ' Row 2 comes from the left neighbour, using the same per-operation ordering
                ' rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        r.chiffre3.Text = chiffre3d
                        r.chiffre4.Text = chiffre1g
                        r.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > (chiffre1g) Then
                            r.chiffre3.Text = chiffre3d
                            r.chiffre4.Text = chiffre1g
                        Else
                            r.chiffre3.Text = chiffre1g
                            r.chiffre4.Text = chiffre3d
                        End If
                        r.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            r.chiffre3.Text = chiffre3d
                            r.chiffre4.Text = chiffre1g
                        Else
                            r.chiffre3.Text = chiffre1g
                            r.chiffre4.Text = chiffre3d
                        End If
                        r.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > (chiffre1g) Then
                            r.chiffre3.Text = chiffre3d
                            r.chiffre4.Text = chiffre1g
                        Else
                            r.chiffre3.Text = chiffre1g
                            r.chiffre4.Text = chiffre3d
                        End If
                        r.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the right neighbour found under this attempt, pairing chiffre4g
                ' with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        r.chiffre5.Text = chiffre4g
                        r.chiffre6.Text = chiffre1d
                        r.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            r.chiffre5.Text = chiffre4g
                            r.chiffre6.Text = chiffre1d
                        Else
                            r.chiffre5.Text = chiffre1d
                            r.chiffre6.Text = chiffre4g
                        End If
                        r.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            r.chiffre5.Text = chiffre4g
                            r.chiffre6.Text = chiffre1d
                        Else
                            r.chiffre5.Text = chiffre1d
                            r.chiffre6.Text = chiffre4g
                        End If
                        r.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            r.chiffre5.Text = chiffre4g
                            r.chiffre6.Text = chiffre1d
                        Else
                            r.chiffre5.Text = chiffre1d
                            r.chiffre6.Text = chiffre4g
                        End If
                        r.signe3.Text = ":"
                    End If
                End If
                ' Rows whose neighbour was not found are blanked with "/" and their boxes
                ' disabled. The total box is also disabled when both extra rows are missing.
                If trd3 = 0 Then
                    r.chiffre3.Text = "/"
                    r.chiffre4.Text = "/"
                    r.resultat2.Text = "/"
                    r.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    r.chiffre5.Text = "/"
                    r.chiffre6.Text = "/"
                    r.resultat3.Text = "/"
                    r.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    r.total.Text = "/"
                    r.total.Enabled = False
                End If
                ' Same multiplier prefix rule as the other two forms.
                If chiffremultiple = 1 Then
                    r.m1.Text = nombrechiffre & " x"
                    r.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        r.m3.Text = nombrechiffre & " x"
                        r.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        r.m5.Text = nombrechiffre & " x"
                        r.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' If no attachment happened, which includes every drop too low to snap, the piece goes
        ' back to triangle35_1's position. Rejections that exited earlier have already done this.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_4.Top = triangle35_1.Top
            triangle35_4.Left = triangle35_1.Left

        End If
        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. Rejected drops
        ' left through Exit Sub before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
