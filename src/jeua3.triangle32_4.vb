' Handles the release of the draggable piece triangle32_4 inside Panel1. A right release swaps it
' for triangle32_5. Otherwise the handler tries to lock it against a disabled piece named
' triangle{n}_1, _3 or _5: first with that piece 30 px to its left, then 30 px to its right, then
' 53 px above it, each within 10 px. A contact is kept only if couleur_triangle yields an allowed
' couleur value for the facing side; otherwise the piece returns to triangle32_1's position. After
' a lock, exact neighbours on the other two sides are checked the same way, and the drop is
' refused if a disabled even-numbered piece already sits at those coordinates; then a calculseul
' form shows one operand pair per touching side, built from chiffrage values and operation, and
' compteurtriangle is incremented.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle32_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_4.MouseUpEvent
        ' The right button swaps this piece for triangle32_5, and the placement checks below do not
        ' run for triangle32_4 after a right release.
        If e.button = 2 Then
            triangle32_4.Visible = False
            triangle32_5.Visible = True
            triangle32_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a release of any other button, such as the
        ' middle one, still runs the whole placement logic below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are read later to pick the contact side (trg1, trg2, trg3), to decide which
        ' rows of the calculseul form get real operands (trd*, trh*), and to decide whether to
        ' count the piece. They live outside this method, so they must be zeroed on every release,
        ' or a previous drop's flags would leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed second operands paired with each neighbour's number in the form
        ' rows; the handler resets them to 1 before any row is filled.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1

        ' Builds every name triangle1_1 to triangle61_5 with an odd suffix (183 names) and
        ' compares each against every control in Panel1. Because the suffix is odd, this piece's
        ' own name, ending in _4, can never match here. Enabled = False marks a piece already
        ' locked on the panel, as this handler itself does when it locks.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    ' A drop only snaps while this piece's top is more than one triangle1_1 height
                    ' above socle1's top. A piece released lower sets no flag in any of the three
                    ' attempts and is sent back to triangle32_1 at the end.
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 drops the eight letters of "triangle". For
                        ' "triangle12_3" it gives "12_3", so couleur1 becomes "coul12_3d". The
                        ' length 12 is just enough to keep the whole remainder.
                        couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                        ' couleur1 is assigned right before couleur_triangle() and couleur is
                        ' tested right after, so this order must be kept in each scan. The call
                        ' runs for every disabled odd piece, including those far from the drop.
                        couleur_triangle()
                        ' The existing piece must sit 30 px to the left, within ±10 px on both
                        ' axes. With ctrl at Left 200, Top 100, a drop at Left 236, Top 95 gives
                        ' offsets 6 and -5 and snaps to Left 230, Top 100. A drop at Left 241
                        ' gives 11 and is ignored.
                        If triangle32_4.Top - ctrl.Top <= 10 And triangle32_4.Top - ctrl.Top >= -10 And triangle32_4.Left - (ctrl.Left + 30) <= 10 And triangle32_4.Left - (ctrl.Left + 30) >= -10 Then
                            ' For a neighbour on the left, only couleur 3 or 4 is accepted. The
                            ' scan does not stop after a snap: a later control that is within ±10
                            ' px of the new position is tested too and can overwrite chiffre2d or
                            ' reject the drop.
                            If couleur = 3 Or couleur = 4 Then

                                ' chiffre is set to the same key just before chiffrage(), and
                                ' chiffred is read right after, so the number for this contact
                                ' comes from that call.
                                chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                chiffrage()
                                chiffre2d = chiffred
                                ' Snapping to exact offsets (Left + 30, same Top) is what lets the
                                ' later neighbour and overlap checks use strict equality instead
                                ' of a tolerance.
                                triangle32_4.Top = ctrl.Top
                                triangle32_4.Left = ctrl.Left + 30
                                ' Disabling the piece marks it as locked, so later drags of other
                                ' pieces see it as a neighbour in their own scans.
                                triangle32_4.Enabled = False
                                trg1 = 1
                            Else
                                ' On a couleur mismatch the piece is moved back to triangle32_1's
                                ' coordinates and the handler ends, so no form is opened and the
                                ' counter is not incremented.
                                triangle32_4.Top = triangle32_1.Top
                                triangle32_4.Left = triangle32_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second side for a left-side lock: a locked odd piece exactly 30 px to the right on the
        ' same row. Strict equality works because the piece now sits on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key uses suffix g because this neighbour faces the piece
                                ' from the right.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' If the piece snapped to Left 230, Top 100, only a locked piece
                                ' at exactly Left 260, Top 100 counts here.
                                If triangle32_4.Left + 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then

                                    ' A neighbour on the right accepts couleur 2 or 4; its
                                    ' chiffrage value becomes chiffre3g for the second form row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Here the piece is already disabled from the snap, so the
                                        ' reject path re-enables it as well as moving it back.
                                        ' Without this it would stay locked at triangle32_1's
                                        ' position.
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        triangle32_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side for a left-side lock: a locked odd piece exactly 53 px higher with the same
        ' Left, checked through its b key.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: a piece locked at Top 153, Left 230 matches only a
                                ' piece at Top 100, Left 230.
                                If triangle32_4.Top - 53 = ctrl3.Top And triangle32_4.Left = ctrl3.Left Then

                                    ' A piece above accepts couleur 1 or 4; its value becomes
                                    ' chiffre4b for the third form row.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left

                                        triangle32_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the names ending in _2, _4 and _6. If a disabled piece already
        ' occupies exactly these coordinates, the drop is undone. This piece's own name is
        ' excluded because it was just disabled at these very coordinates and would otherwise
        ' always match itself.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                        If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then
                            triangle32_4.Enabled = True
                            triangle32_4.Top = triangle32_1.Top
                            triangle32_4.Left = triangle32_1.Left
                            triangle32_4.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next
        Next

        ' The form opens only after every check above has passed, so any reject path exits before
        ' a calculseul window exists.
        If trg1 = 1 Then

            Dim calculgauche As New calculseul
            calculgauche.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves row 1 without operands or a sign.
            If operation = 1 Then
                calculgauche.chiffre1.Text = chiffre2d
                calculgauche.chiffre2.Text = chiffre1g
                calculgauche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 3 and chiffre1g =
                ' 7, chiffre1 shows 7 and chiffre2 shows 3. Division below uses the same ordering.
                If chiffre2d > chiffre1g Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2. For
                ' example, Rnd 0.73 gives Int(2.46) = 2, which shows chiffre1g first; Rnd 0.2
                ' gives 1, which keeps chiffre2d first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = ":"
            End If


            ' Row 2 pairs the right-hand neighbour's chiffre3g with chiffre1d, using the same sign
            ' and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculgauche.chiffre3.Text = chiffre3g
                    calculgauche.chiffre4.Text = chiffre1d
                    calculgauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the value from the piece above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculgauche.chiffre5.Text = chiffre4b
                    calculgauche.chiffre6.Text = chiffre1h
                    calculgauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" in their operand and result boxes, and the result
            ' box is disabled so it cannot be filled.
            If trd1 = 0 Then
                calculgauche.chiffre3.Text = "/"
                calculgauche.chiffre4.Text = "/"
                calculgauche.resultat2.Text = "/"
                calculgauche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculgauche.chiffre5.Text = "/"
                calculgauche.chiffre6.Text = "/"
                calculgauche.resultat3.Text = "/"
                calculgauche.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are empty; with one extra row it
            ' stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculgauche.total.Text = "/"
                calculgauche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets a nombrechiffre & " x" label in
            ' front of both operands; row 1 always has them, rows 2 and 3 only when their
            ' neighbour was found.
            If chiffremultiple = 1 Then
                calculgauche.m1.Text = nombrechiffre & " x"
                calculgauche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculgauche.m3.Text = nombrechiffre & " x"
                    calculgauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculgauche.m5.Text = nombrechiffre & " x"
                    calculgauche.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Right-side attempt, reached only if no left-side lock happened, so a drop near both
        ' kinds of neighbour locks on the left-side one first.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        ' Same height limit against socle1 as in the first attempt.
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                            couleur_triangle()
                            ' The existing piece must sit 30 px to the right, within ±10 px. With
                            ' ctrl at Left 200, Top 100, a drop at Left 165 gives 165 - 170 = -5
                            ' and snaps to Left 170, Top 100.
                            If triangle32_4.Top - ctrl.Top <= 10 And triangle32_4.Top - ctrl.Top >= -10 And triangle32_4.Left - (ctrl.Left - 30) <= 10 And triangle32_4.Left - (ctrl.Left - 30) >= -10 Then
                                ' The facing side of that piece is g, which accepts couleur 2 or
                                ' 4.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle32_4.Top = ctrl.Top
                                    triangle32_4.Left = ctrl.Left - 30
                                    triangle32_4.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only on this path, and nothing in this
                                    ' handler resets it.
                                    gauche = 1
                                Else
                                    triangle32_4.Top = triangle32_1.Top
                                    triangle32_4.Left = triangle32_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second side for a right-side lock: a locked odd piece exactly 30 px to the left,
            ' through its d key.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle32_4.Left - 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then
                                        ' The d side accepts couleur 3 or 4, and the value is
                                        ' stored as chiffre3d.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The piece was disabled at the snap, so this reject
                                            ' path re-enables it.
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third side: a locked piece 53 px above with the same Left, as in the first attempt.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle32_4.Top - 53 = ctrl3.Top And triangle32_4.Left = ctrl3.Left Then
                                        ' Stores the piece-above value in chiffre4b, the same
                                        ' field the first attempt uses for its third row.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left

                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as in the first attempt; it runs whether or not the right-side
            ' snap happened.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then

                                triangle32_4.Enabled = True
                                triangle32_4.Top = triangle32_1.Top
                                triangle32_4.Left = triangle32_1.Left
                                triangle32_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculdroite As New calculseul
                calculdroite.Show()
                If operation = 1 Then
                    calculdroite.chiffre1.Text = chiffre2g
                    calculdroite.chiffre2.Text = chiffre1d
                    calculdroite.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction, so with chiffre2g = 8 and chiffre1d = 2
                    ' the row reads 8 - 2.
                    If chiffre2g > chiffre1d Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = ":"
                End If


                ' Filled only if the left neighbour passed its couleur check.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculdroite.chiffre3.Text = chiffre3d
                        calculdroite.chiffre4.Text = chiffre1g
                        calculdroite.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = ":"
                    End If
                End If

                ' Filled only if the piece above passed its couleur check.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdroite.chiffre5.Text = chiffre4b
                        calculdroite.chiffre6.Text = chiffre1h
                        calculdroite.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked with "/" exactly as in the left-side
                ' form.
                If trd2 = 0 Then
                    calculdroite.chiffre3.Text = "/"
                    calculdroite.chiffre4.Text = "/"
                    calculdroite.resultat2.Text = "/"
                    calculdroite.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculdroite.chiffre5.Text = "/"
                    calculdroite.chiffre6.Text = "/"
                    calculdroite.resultat3.Text = "/"
                    calculdroite.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculdroite.total.Text = "/"
                    calculdroite.total.Enabled = False
                End If
                ' The nombrechiffre labels follow the same rule: rows 2 and 3 get them only when
                ' trd2 or trh2 is set.
                If chiffremultiple = 1 Then
                    calculdroite.m1.Text = nombrechiffre & " x"
                    calculdroite.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdroite.m3.Text = nombrechiffre & " x"
                        calculdroite.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculdroite.m5.Text = nombrechiffre & " x"
                        calculdroite.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Below attempt, tried only when neither side lock happened. The existing piece must be
        ' about 53 px above this one.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then

                            couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                            couleur_triangle()

                            ' Example: ctrl at Top 100, Left 200 and a drop at Top 160, Left 204
                            ' give 160 - 100 - 53 = 7 and an offset of 4, so the piece snaps to
                            ' Top 153, Left 200.
                            If triangle32_4.Top - ctrl.Top - 53 <= 10 And triangle32_4.Top - ctrl.Top - 53 >= -10 And triangle32_4.Left - ctrl.Left <= 10 And triangle32_4.Left - ctrl.Left >= -10 Then
                                ' The facing side of the piece above is b, which accepts couleur 1
                                ' or 4; its value goes to chiffre2b.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    triangle32_4.Top = ctrl.Top + 53
                                    triangle32_4.Left = ctrl.Left
                                    triangle32_4.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle32_4.Top = triangle32_1.Top
                                    triangle32_4.Left = triangle32_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second side for a below lock: a locked piece exactly 30 px to the left, through its
            ' d key.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle32_4.Left - 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then
                                        ' The d side accepts couleur 3 or 4, and the value is
                                        ' stored as chiffre3d.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third side for a below lock: a locked piece exactly 30 px to the right. Unlike the
            ' other attempts, trh3 and chiffre4g here record a right-hand neighbour, not one
            ' above.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle32_4.Left + 30 = ctrl3.Left And triangle32_4.Top = ctrl3.Top Then
                                        ' The g side accepts couleur 2 or 4.
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left

                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard again, run before the form is opened.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then
                                triangle32_4.Enabled = True
                                triangle32_4.Top = triangle32_1.Top
                                triangle32_4.Left = triangle32_1.Left
                                triangle32_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculdroitebas As New calculseul
                calculdroitebas.Show()
                If operation = 1 Then
                    calculdroitebas.chiffre1.Text = chiffre2b
                    calculdroitebas.chiffre2.Text = chiffre1h
                    calculdroitebas.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculdroitebas.chiffre1.Text = chiffre2b
                        calculdroitebas.chiffre2.Text = chiffre1h
                    Else
                        calculdroitebas.chiffre1.Text = chiffre1h
                        calculdroitebas.chiffre2.Text = chiffre2b
                    End If
                    calculdroitebas.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroitebas.chiffre1.Text = chiffre2b
                        calculdroitebas.chiffre2.Text = chiffre1h
                    Else
                        calculdroitebas.chiffre1.Text = chiffre1h
                        calculdroitebas.chiffre2.Text = chiffre2b
                    End If
                    calculdroitebas.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculdroitebas.chiffre1.Text = chiffre2b
                        calculdroitebas.chiffre2.Text = chiffre1h
                    Else
                        calculdroitebas.chiffre1.Text = chiffre1h
                        calculdroitebas.chiffre2.Text = chiffre2b
                    End If
                    calculdroitebas.signe1.Text = ":"
                End If

                ' Left-neighbour row, filled only when trd3 is set.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculdroitebas.chiffre3.Text = chiffre3d
                        calculdroitebas.chiffre4.Text = chiffre1g
                        calculdroitebas.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdroitebas.chiffre3.Text = chiffre3d
                            calculdroitebas.chiffre4.Text = chiffre1g
                        Else
                            calculdroitebas.chiffre3.Text = chiffre1g
                            calculdroitebas.chiffre4.Text = chiffre3d
                        End If
                        calculdroitebas.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdroitebas.chiffre3.Text = chiffre3d
                            calculdroitebas.chiffre4.Text = chiffre1g
                        Else
                            calculdroitebas.chiffre3.Text = chiffre1g
                            calculdroitebas.chiffre4.Text = chiffre3d
                        End If
                        calculdroitebas.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdroitebas.chiffre3.Text = chiffre3d
                            calculdroitebas.chiffre4.Text = chiffre1g
                        Else
                            calculdroitebas.chiffre3.Text = chiffre1g
                            calculdroitebas.chiffre4.Text = chiffre3d
                        End If
                        calculdroitebas.signe2.Text = ":"
                    End If
                End If
                ' Right-neighbour row, filled only when trh3 is set.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculdroitebas.chiffre5.Text = chiffre4g
                        calculdroitebas.chiffre6.Text = chiffre1d
                        calculdroitebas.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculdroitebas.chiffre5.Text = chiffre4g
                            calculdroitebas.chiffre6.Text = chiffre1d
                        Else
                            calculdroitebas.chiffre5.Text = chiffre1d
                            calculdroitebas.chiffre6.Text = chiffre4g
                        End If
                        calculdroitebas.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdroitebas.chiffre5.Text = chiffre4g
                            calculdroitebas.chiffre6.Text = chiffre1d
                        Else
                            calculdroitebas.chiffre5.Text = chiffre1d
                            calculdroitebas.chiffre6.Text = chiffre4g
                        End If
                        calculdroitebas.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculdroitebas.chiffre5.Text = chiffre4g
                            calculdroitebas.chiffre6.Text = chiffre1d
                        Else
                            calculdroitebas.chiffre5.Text = chiffre1d
                            calculdroitebas.chiffre6.Text = chiffre4g
                        End If
                        calculdroitebas.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their results disabled, as in the other
                ' two forms.
                If trd3 = 0 Then
                    calculdroitebas.chiffre3.Text = "/"
                    calculdroitebas.chiffre4.Text = "/"
                    calculdroitebas.resultat2.Text = "/"
                    calculdroitebas.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculdroitebas.chiffre5.Text = "/"
                    calculdroitebas.chiffre6.Text = "/"
                    calculdroitebas.resultat3.Text = "/"
                    calculdroitebas.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculdroitebas.total.Text = "/"
                    calculdroitebas.total.Enabled = False
                End If
                ' The nombrechiffre labels are added only to rows that have operands.
                If chiffremultiple = 1 Then
                    calculdroitebas.m1.Text = nombrechiffre & " x"
                    calculdroitebas.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculdroitebas.m3.Text = nombrechiffre & " x"
                        calculdroitebas.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculdroitebas.m5.Text = nombrechiffre & " x"
                        calculdroitebas.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No lock in any attempt, for example from a drop too low or too far from every locked
        ' piece, returns the piece to triangle32_1's coordinates. It was never disabled on this
        ' path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_4.Top = triangle32_1.Top
            triangle32_4.Left = triangle32_1.Left
        End If
        ' The counter rises once per successful drop, whichever attempt locked it. compteur shows
        ' the running value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
