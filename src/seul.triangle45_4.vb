' Snaps the dropped piece triangle45_4 against pieces already fixed on panel1 and, when it fits,
' opens a calculseul form holding the sums its touching edges call for. On mouse-up it tries three
' placements in a fixed order: to the right of a fixed piece, to the left of one, then directly
' under one. Each later attempt runs only if the earlier ones snapped nothing. After a snap it
' checks the piece's other two neighbours and cancels the drop if a touching edge has a colour
' that is not accepted or if an even-numbered fixed piece already sits at that spot. The
' trg/trd/trh flags and the chiffre values carry each scan's result into the form-filling step,
' and compteur counts the drops that succeed.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle45_4. Every path ends in one of three
    ''' ways: the piece is snapped and disabled, it is swapped for triangle45_5, or it is moved back
    ''' to triangle45_1's position. The form and the counter are only touched when a snap survives
    ''' every check.
    ''' </summary>
    Private Sub triangle45_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_4.MouseUpEvent
        ' The right button hides this piece and shows triangle45_5 on top in its place. The rest of
        ' the handler does not run for triangle45_4.
        If e.button = 2 Then ' * clique bouton droit *
            triangle45_4.Visible = False
            triangle45_5.Visible = True
            ' BringToFront raises triangle45_5 above overlapping controls in the z-order, so it is
            ' the piece that is seen and clicked next.
            triangle45_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Any other button that is not the right one
        ' still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record, for each attempt (1 = right of a fixed piece, 2 = left of one, 3
        ' = under one), whether the main edge matched (trg), the second neighbour matched (trd)
        ' and the third matched (trh). They must start at 0 on every drop because the later blocks
        ' decide what to run from them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own numbers on its g, d and h edges. Each is paired with the number read
        ' from a neighbour's touching edge when the operand pairs are built.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 2
        ' Attempt 1 looks for a fixed piece whose right ("d") edge this piece will touch. Only the
        ' odd suffixes 1, 3 and 5 are scanned, so triangle45_4 itself (suffix 4) is never compared
        ' with itself. Each built name is found by walking every control directly inside panel1.
        For a = 1 To 61 Step 1 ' * colonne *
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 the name is "triangle12_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a fixed piece. The drop is only considered
                        ' while the piece is above socle1 by at least triangle1_1's height. For
                        ' example, with socle1.Top = 600 and a height of 50, Top must be under
                        ' 550.
                        If ctrl.Enabled = False And triangle45_4.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 keeps only the
                            ' suffix. "triangle12_3" gives "coul12_3d", the name of that piece's
                            ' right edge. The length 12 is longer than any suffix up to "61_5".
                            ' The colour test right after the couleur_triangle call reads couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The window is ±10 on each axis around the spot 30 to the right of
                            ' the fixed piece. Example: a fixed piece at Left 100, Top 200 and a
                            ' drop at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5.
                            ' Both are inside, so the piece snaps to Left 130, Top 200.
                            If triangle45_4.Top - ctrl.Top <= 10 And triangle45_4.Top - ctrl.Top >= -10 And triangle45_4.Left - (ctrl.Left + 30) <= 10 And triangle45_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 2 and 4 are accepted on a fixed piece's right edge.
                                ' Any other colour in range sends the piece back at once, before
                                ' any form or counter change, even if a later control would have
                                ' matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage receives the same edge name through chiffre, and
                                    ' its "d" result is kept in chiffre2d, the fixed side of pair
                                    ' 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle45_4.Top = ctrl.Top
                                    triangle45_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The neighbour checks
                                    ' below compare exact coordinates, which only line up because
                                    ' the position was just snapped onto the fixed piece's row.
                                    ' The scan does not stop here, so a later control in range is
                                    ' tested against the snapped position.
                                    triangle45_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for attempt 1: a fixed piece exactly 30 to the right with the same Top,
        ' whose left ("g") edge now touches this piece's right edge. Any colour from 1 to 4 is
        ' accepted, and its number pairs with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1 ' * colonne *
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality is used here, not the ±10 window, since this
                                ' piece already sits on a snapped position.
                                If triangle45_4.Left + 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejected neighbour colour undoes the snap: the piece
                                        ' returns to triangle45_1's position and is enabled again.
                                        ' The Exit Sub means no form opens and compteur does not
                                        ' change, even though trg1 is already 1.
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        triangle45_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour for attempt 1: a fixed piece exactly 53 above with the same Left, whose
        ' bottom ("b") edge touches this piece. Only colours 1 and 4 pass. Its number goes to
        ' chiffre4b and pairs with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1 ' * colonne *
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Because the snap copied ctrl.Top exactly, a piece above must sit
                                ' at Top - 53 to the unit. For example, with this piece at Top 253
                                ' the one above must be at Top 200.
                                If triangle45_4.Top - 53 = ctrl3.Top And triangle45_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same undo as for the right neighbour: back to
                                        ' triangle45_1's position, enabled, with no form.
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        triangle45_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Runs whether or not attempt 1 snapped. If a fixed piece with an even suffix (2, 4 or 6)
        ' already sits at exactly this position, the drop is cancelled. The name test skips
        ' triangle45_4 itself, which is disabled once snapped and would otherwise always match its
        ' own position. Example: triangle20_2 at Left 130, Top 200 blocks a snap to Left 130, Top
        ' 200.
        For h = 1 To 61 Step 1 ' * colonne *
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                triangle45_4.Enabled = True
                                triangle45_4.Top = triangle45_1.Top
                                triangle45_4.Left = triangle45_1.Left
                                triangle45_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise form is built only when attempt 1 snapped and no check above exited. Each
        ' drop creates a new calculseul instance, so every successful drop opens its own window.
        If trg1 = 1 Then
            Dim calcul3 As New calculseul

            calcul3.Show()
            ' All three attempts start Timer2 and set valide to "1" together with showing the
            ' form.
            Timer2.Enabled = True
            valide.Text = "1"
            ' Pair 1 puts the fixed piece's d number against this piece's g number, and operation
            ' picks the sign. With 1 the numbers are added in fixed order. With 2 and 4 the larger
            ' comes first, so chiffre2d = 5 and chiffre1g = 8 give "8 - 5". With 3 the order is
            ' random. Any other value leaves the pair fields untouched.
            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2d
                calcul3.chiffre2.Text = chiffre1g
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two numbers are equal the Else branch puts chiffre1g first, which gives
                ' the same result either way.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0,1), so 2 *
                ' Rnd() + 1 lies in [1,3) and Int gives 1 or 2. For example, Rnd = 0.7 gives 2.4,
                ' so mul = 2 and chiffre1g goes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = ":"
            End If
            ' Pair 2 is filled only when the right-hand neighbour matched. It sets that
            ' neighbour's g number against this piece's d number, with the same ordering rules as
            ' pair 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre3.Text = chiffre3g
                    calcul3.chiffre4.Text = chiffre1d
                    calcul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = ":"
                End If
            End If
            ' Pair 3 is filled only when the piece above matched: its b number against this
            ' piece's h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre5.Text = chiffre4b
                    calcul3.chiffre6.Text = chiffre1h
                    calcul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour shows "/" in its operands and result, and its result box is
            ' disabled so only matched pairs can be answered.
            If trd1 = 0 Then
                calcul3.chiffre3.Text = "/"
                calcul3.chiffre4.Text = "/"
                calcul3.resultat2.Text = "/"
                calcul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul3.chiffre5.Text = "/"
                calcul3.chiffre6.Text = "/"
                calcul3.resultat3.Text = "/"
                calcul3.resultat3.Enabled = False
            End If
            ' With neither neighbour matched only pair 1 remains, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul3.total.Text = "/"
                calcul3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a pair in use gets a multiplier
            ' prefix. For example, nombrechiffre = 3 gives "3 x". Labels of unused pairs are left
            ' as they are.
            If chiffremultiple = 1 Then
                calcul3.m1.Text = nombrechiffre & " x"
                calcul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul3.m3.Text = nombrechiffre & " x"
                    calcul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul3.m5.Text = nombrechiffre & " x"
                    calcul3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 is reached only when attempt 1 did not snap. The piece is placed 30 to the
        ' left of a fixed piece, touching that piece's left ("g") edge, with the same ±10 window
        ' and the same height rule. Any colour from 1 to 4 passes.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1 ' * colonne *
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: a fixed piece at Left 100, Top 200 and a drop at Left
                                ' 62, Top 208 give 62 - 70 = -8 and 208 - 200 = 8. The piece snaps
                                ' to Left 70, Top 200.
                                If triangle45_4.Top - ctrl.Top <= 10 And triangle45_4.Top - ctrl.Top >= -10 And triangle45_4.Left - (ctrl.Left - 30) <= 10 And triangle45_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The fixed piece's g number becomes the first value of
                                        ' pair 1 and is set against this piece's d number.
                                        chiffre2g = chiffreg
                                        triangle45_4.Top = ctrl.Top
                                        triangle45_4.Left = ctrl.Left - 30
                                        triangle45_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set by this attempt and by no other path in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour on the left: a fixed piece exactly 30 to the left with the same Top. Its
            ' right ("d") edge must have colour 2 or 4, and its number, kept in chiffre3d, pairs
            ' with this piece's g number.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1 ' * colonne *
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_4.Left - 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A failed left neighbour undoes this attempt's snap
                                            ' in the same way as in attempt 1.
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece above is tested as in attempt 1: exactly 53 above with the same Left, b
            ' edge colour 1 or 4, stored in chiffre4b with flag trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1 ' * colonne *
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle45_4.Top - 53 = ctrl3.Top And triangle45_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check that ran before this block used the position the piece had
            ' before this attempt moved it. It is repeated here for the newly snapped position.
            For h = 1 To 61 Step 1 ' * colonne *
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                    triangle45_4.Enabled = True
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    triangle45_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt 2. Pair 1 sets the fixed piece's g number against this piece's d
            ' number. Pair 2 sets the left neighbour's d number against this piece's g number.
            ' Pair 3 sets the piece above against h. The sign and ordering rules match attempt 1.
            If trg2 = 1 Then
                Dim calcul3 As New calculseul

                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2g
                    calcul3.chiffre2.Text = chiffre1d
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again put the larger value first. For example,
                    ' chiffre2g = 3 and chiffre1d = 2 give "3 - 2".
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Blanking of missing pairs follows the trd2/trh2 flags of this attempt only. The
                ' attempt 1 flags are all 0 on this path.
                If trd2 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 is reached only when neither side attempt snapped. The piece goes directly
        ' under a fixed piece, 53 below its Top with an equal Left, within ±10. That piece's
        ' bottom ("b") edge must be colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1 ' * colonne *
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: a fixed piece at Left 100, Top 200 and a drop at Left
                                ' 96, Top 259 give 259 - 200 - 53 = 6 and 96 - 100 = -4. The piece
                                ' snaps to Left 100, Top 253.
                                If triangle45_4.Top - ctrl.Top - 53 <= 10 And triangle45_4.Top - ctrl.Top - 53 >= -10 And triangle45_4.Left - ctrl.Left <= 10 And triangle45_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle45_4.Top = ctrl.Top + 53
                                        triangle45_4.Left = ctrl.Left
                                        triangle45_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this attempt both other neighbours are side ones. The left neighbour is exactly
            ' 30 to the left with the same Top, its d edge must be 2 or 4, and its number goes to
            ' chiffre3d with flag trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1 ' * colonne *
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_4.Left - 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour is exactly 30 to the right, and its g edge may be any colour
            ' from 1 to 4. Its number goes to chiffre4g with flag trh3, so pair 3 in this attempt
            ' comes from a side, not from above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1 ' * colonne *
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle45_4.Left + 30 = ctrl3.Left And triangle45_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same even-suffix occupancy test, now at the position under the fixed piece.
            For h = 1 To 61 Step 1 ' * colonne *
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                    triangle45_4.Enabled = True
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    triangle45_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt 3. Pair 1 sets the fixed piece's b number against this piece's h
            ' number. Pair 2 sets the left neighbour's d number against g. Pair 3 sets the right
            ' neighbour's g number against d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul

                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' chiffre4g and chiffre1d fill chiffre5/chiffre6 here, unlike the other two
                ' attempts, where those fields hold the piece above and chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Missing side neighbours are blanked by this attempt's trd3/trh3 flags, as in the
                ' other two attempts.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no attempt snapped, the piece goes back to triangle45_1's position. On this path it
        ' was never disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_4.Top = triangle45_1.Top
            triangle45_4.Left = triangle45_1.Left
        End If
        ' A successful drop increases compteurtriangle and shows it in compteur. Drops cancelled
        ' by an Exit Sub above never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
