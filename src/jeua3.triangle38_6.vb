' Handles the drop of the triangle38_6 piece on Panel1. It looks for a placed (disabled) piece to
' attach to, checks that the touching sides carry compatible color codes, and opens a calculseul
' window holding the arithmetic pairs formed across those sides. Three attachment cases are tried
' in order: anchor to the left, anchor to the right, then anchor above. Each later case runs only
' when the earlier ones found no anchor. Color codes come from couleur_triangle and side values
' from chiffrage; both pass data through shared form fields (couleur1/couleur,
' chiffre/chiffreg/chiffred/chiffreb). Any color clash or overlap sends the piece back to
' triangle38_1's position and ends the handler.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything the handler decides is passed through form-level fields rather than locals. These
    ''' are the tr* flags, the chiffre* values, couleur, operation, mul, chiffremultiple and
    ''' compteurtriangle. A call to couleur_triangle or chiffrage in the middle of the handler
    ''' therefore overwrites values that earlier steps read.
    ''' </summary>
    Private Sub triangle38_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_6.MouseUpEvent
        ' Right button (2) swaps this piece for triangle38_1. Every rejection below sends the
        ' piece back to that piece's position. The rest of the handler does not run after the swap.
        If e.button = 2 Then
            triangle38_6.Visible = False
            triangle38_1.Visible = True
            triangle38_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than 1 or 2 still runs the
        ' placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are reset on every drop. The tr?1 flags belong to the anchor-on-the-left case,
        ' tr?2 to the anchor-on-the-right case and tr?3 to the anchor-above case. The g/d/h letter
        ' marks the first, second and third row of the calculation window, so a flag left at 1
        ' from an earlier drop would fill a row with stale values.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are this piece's own fixed side values: 9 on its g side, 8 on its d side and 4 on
        ' its h side. Each one is paired with the value of whichever neighbor side it touches.
        chiffre1g = 9
        chiffre1d = 8
        chiffre1h = 4
        ' The loops build the names triangle1_1 up to triangle61_5, using odd suffixes (1, 3, 5)
        ' only, which gives 183 names. Each name is matched by scanning every control in Panel1,
        ' so a missing name is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as an already placed piece. The drop must
                        ' also be higher than socle1 by at least one piece height. For instance,
                        ' if socle1.Top were 500 and triangle1_1.Height 50, only a Top below 450
                        ' could attach.
                        If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is 8 characters long, so Mid from position 9 keeps the
                            ' "a_b" part of the name. For triangle12_3 this gives "12_3", which
                            ' makes couleur1 = "coul12_3d", the key for that piece's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads couleur1 and leaves its result in couleur. It
                            ' runs for every placed piece before the distance test, so couleur
                            ' always reflects the last piece examined.
                            couleur_triangle()
                            ' The drop point is compared with the spot 30 pixels to the right of
                            ' the anchor, allowing ±10 on both axes. Example: anchor at Left 100,
                            ' Top 200, piece dropped at Left 137, Top 195. Then Left − 130 = 7 and
                            ' Top − 200 = −5, both inside the window, so the piece snaps to (130,
                            ' 200).
                            If triangle38_6.Top - ctrl.Top <= 10 And triangle38_6.Top - ctrl.Top >= -10 And triangle38_6.Left - (ctrl.Left + 30) <= 10 And triangle38_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's d side only color code 1 or the wildcard code 4
                                ' is accepted; any other code rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre and leaves the side value in
                                    ' chiffred. It is copied into chiffre2d at once because later
                                    ' chiffrage calls reuse the same output fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters. The neighbor and
                                    ' overlap tests that follow compare positions with strict
                                    ' equality, not with the ±10 window.
                                    triangle38_6.Top = ctrl.Top
                                    triangle38_6.Left = ctrl.Left + 30
                                    ' Disabling the piece makes the searches count it as placed,
                                    ' the same way they recognize the other pieces.
                                    triangle38_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a color clash the piece returns to triangle38_1's
                                    ' position. No window opens and the counter is not
                                    ' incremented.
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The extra-neighbor checks run only after a snap, because they measure from the piece's
        ' final exact position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This looks for a placed piece exactly 30 pixels to the right, at
                                ' the same Top. Its g side touches this piece's d side.
                                If triangle38_6.Left + 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                    ' A g side accepts color code 2 or the wildcard 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        ' Enabled is restored because the snap step disabled the
                                        ' piece. Without this, the piece would stay counted as
                                        ' placed even though it has been sent back.
                                        triangle38_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This checks for a placed piece exactly 53 pixels higher at the same Left. Its b side is
        ' compared, and it must carry code 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with this piece snapped at Top 253, Left 130, a placed
                                ' piece at Top 200, Left 130 qualifies.
                                If triangle38_6.Top - 53 = ctrl3.Top And triangle38_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        triangle38_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check scans even-suffix pieces (2, 4, 6). It runs even when no anchor was
        ' found in the first case, so dropping exactly onto another placed even piece is rejected
        ' here.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name comparison keeps the piece from matching itself, since it
                            ' is disabled and shares its own coordinates after a snap.
                            If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                triangle38_6.Enabled = True
                                triangle38_6.Top = triangle38_1.Top
                                triangle38_6.Left = triangle38_1.Left
                                triangle38_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A fresh calculseul window is created for each successful drop. Its fields are filled
        ' after Show, so the window is already visible while the text is set.
        If trg1 = 1 Then
            Dim calculdepart1 As New calculseul
            calculdepart1.Show()
            ' The operation codes are 1 = addition, 2 = subtraction, 3 = multiplication and 4 =
            ' division. Any other value leaves the first row without operands or sign.
            If operation = 1 Then
                ' Row one pairs the anchor's d value with this piece's g value (9).
                calculdepart1.chiffre1.Text = chiffre2d
                calculdepart1.chiffre2.Text = chiffre1g
                calculdepart1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 3 the row reads 9
                ' − 3. If the two values are equal, the Else branch puts this piece's value first.
                If chiffre2d > chiffre1g Then
                    calculdepart1.chiffre1.Text = chiffre2d
                    calculdepart1.chiffre2.Text = chiffre1g
                Else
                    calculdepart1.chiffre1.Text = chiffre1g
                    calculdepart1.chiffre2.Text = chiffre2d
                End If
                calculdepart1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the clock. Int(2 × Rnd() + 1) yields 1 or 2, giving an
                ' even chance of either operand order for multiplication.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculdepart1.chiffre1.Text = chiffre2d
                    calculdepart1.chiffre2.Text = chiffre1g
                Else
                    calculdepart1.chiffre1.Text = chiffre1g
                    calculdepart1.chiffre2.Text = chiffre2d
                End If
                calculdepart1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so the dividend is never the smaller
                ' operand.
                If chiffre2d > chiffre1g Then
                    calculdepart1.chiffre1.Text = chiffre2d
                    calculdepart1.chiffre2.Text = chiffre1g
                Else
                    calculdepart1.chiffre1.Text = chiffre1g
                    calculdepart1.chiffre2.Text = chiffre2d
                End If
                calculdepart1.signe1.Text = ":"
            End If
            ' Row two exists only if a neighbor touched on the right. It pairs that neighbor's g
            ' value with this piece's d value (8).
            If trd1 = 1 Then
                If operation = 1 Then
                    calculdepart1.chiffre3.Text = chiffre3g
                    calculdepart1.chiffre4.Text = chiffre1d
                    calculdepart1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculdepart1.chiffre3.Text = chiffre3g
                        calculdepart1.chiffre4.Text = chiffre1d
                    Else
                        calculdepart1.chiffre3.Text = chiffre1d
                        calculdepart1.chiffre4.Text = chiffre3g
                    End If
                    calculdepart1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdepart1.chiffre3.Text = chiffre3g
                        calculdepart1.chiffre4.Text = chiffre1d
                    Else
                        calculdepart1.chiffre3.Text = chiffre1d
                        calculdepart1.chiffre4.Text = chiffre3g
                    End If
                    calculdepart1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculdepart1.chiffre3.Text = chiffre3g
                        calculdepart1.chiffre4.Text = chiffre1d
                    Else
                        calculdepart1.chiffre3.Text = chiffre1d
                        calculdepart1.chiffre4.Text = chiffre3g
                    End If
                    calculdepart1.signe2.Text = ":"
                End If
            End If
            ' Row three exists only if a piece sat 53 pixels above. It pairs that piece's b value
            ' with this piece's h value (4).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculdepart1.chiffre5.Text = chiffre4b
                    calculdepart1.chiffre6.Text = chiffre1h
                    calculdepart1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculdepart1.chiffre5.Text = chiffre4b
                        calculdepart1.chiffre6.Text = chiffre1h
                    Else
                        calculdepart1.chiffre5.Text = chiffre1h
                        calculdepart1.chiffre6.Text = chiffre4b
                    End If
                    calculdepart1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdepart1.chiffre5.Text = chiffre4b
                        calculdepart1.chiffre6.Text = chiffre1h
                    Else
                        calculdepart1.chiffre5.Text = chiffre1h
                        calculdepart1.chiffre6.Text = chiffre4b
                    End If
                    calculdepart1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculdepart1.chiffre5.Text = chiffre4b
                        calculdepart1.chiffre6.Text = chiffre1h
                    Else
                        calculdepart1.chiffre5.Text = chiffre1h
                        calculdepart1.chiffre6.Text = chiffre4b
                    End If
                    calculdepart1.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbor show "/" and have their result box disabled, so only rows with
            ' real operands take an answer.
            If trd1 = 0 Then

                calculdepart1.chiffre3.Text = "/"
                calculdepart1.chiffre4.Text = "/"
                calculdepart1.resultat2.Text = "/"
                calculdepart1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculdepart1.chiffre5.Text = "/"
                calculdepart1.chiffre6.Text = "/"
                calculdepart1.resultat3.Text = "/"
                calculdepart1.resultat3.Enabled = False
            End If
            ' The total box is blanked only when both extra rows are empty; one extra row is
            ' enough to keep it enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculdepart1.total.Text = "/"
                calculdepart1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the multiplier label
            ' nombrechiffre & " x". Rows without a neighbor keep their labels untouched.
            If chiffremultiple = 1 Then
                calculdepart1.m1.Text = nombrechiffre & " x"
                calculdepart1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculdepart1.m3.Text = nombrechiffre & " x"
                    calculdepart1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculdepart1.m5.Text = nombrechiffre & " x"
                    calculdepart1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' This is the second case, reached only if no anchor was found to the left. It tries to
        ' attach with the anchor 30 pixels to the right.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit above socle1 applies here.
                            If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g side now faces this piece's d side, so the "g"
                                ' key is looked up.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is the spot 30 pixels left of the anchor. Example:
                                ' anchor at Left 160, Top 200 and a drop at Left 124 gives 124 −
                                ' 130 = −6, which snaps the piece to Left 130.
                                If triangle38_6.Top - ctrl.Top <= 10 And triangle38_6.Top - ctrl.Top >= -10 And triangle38_6.Left - (ctrl.Left - 30) <= 10 And triangle38_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g side accepts code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_6.Top = ctrl.Top
                                        triangle38_6.Left = ctrl.Left - 30
                                        triangle38_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now fixed, this checks its left side for a neighbor.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbor must sit exactly 30 pixels to the left on the
                                    ' same row. Its d side must carry code 1 or 4.
                                    If triangle38_6.Left - 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece is sent back and re-enabled because the
                                            ' snap disabled it.
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The vertical check is identical to the first case: a piece exactly 53 pixels above,
            ' with code 3 or 4 on its b side.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle38_6.Top - 53 = ctrl3.Top And triangle38_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs whether or not this case found an anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                    triangle38_6.Enabled = True
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    triangle38_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one of this window pairs the anchor's g value with this piece's d value (8).
            If trg2 = 1 Then
                Dim calculdepart2 As New calculseul
                calculdepart2.Show()
                If operation = 1 Then
                    calculdepart2.chiffre1.Text = chiffre2g
                    calculdepart2.chiffre2.Text = chiffre1d
                    calculdepart2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger value goes first; for example, with chiffre2g =
                    ' 11 the row reads 11 − 8.
                    If chiffre2g > chiffre1d Then
                        calculdepart2.chiffre1.Text = chiffre2g
                        calculdepart2.chiffre2.Text = chiffre1d
                    Else
                        calculdepart2.chiffre1.Text = chiffre1d
                        calculdepart2.chiffre2.Text = chiffre2g
                    End If
                    calculdepart2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdepart2.chiffre1.Text = chiffre2g
                        calculdepart2.chiffre2.Text = chiffre1d
                    Else
                        calculdepart2.chiffre1.Text = chiffre1d
                        calculdepart2.chiffre2.Text = chiffre2g
                    End If
                    calculdepart2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculdepart2.chiffre1.Text = chiffre2g
                        calculdepart2.chiffre2.Text = chiffre1d
                    Else
                        calculdepart2.chiffre1.Text = chiffre1d
                        calculdepart2.chiffre2.Text = chiffre2g
                    End If
                    calculdepart2.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbor's d value with this piece's g value (9).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculdepart2.chiffre3.Text = chiffre3d
                        calculdepart2.chiffre4.Text = chiffre1g
                        calculdepart2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdepart2.chiffre3.Text = chiffre3d
                            calculdepart2.chiffre4.Text = chiffre1g
                        Else
                            calculdepart2.chiffre3.Text = chiffre1g
                            calculdepart2.chiffre4.Text = chiffre3d
                        End If
                        calculdepart2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdepart2.chiffre3.Text = chiffre3d
                            calculdepart2.chiffre4.Text = chiffre1g
                        Else
                            calculdepart2.chiffre3.Text = chiffre1g
                            calculdepart2.chiffre4.Text = chiffre3d
                        End If
                        calculdepart2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdepart2.chiffre3.Text = chiffre3d
                            calculdepart2.chiffre4.Text = chiffre1g
                        Else
                            calculdepart2.chiffre3.Text = chiffre1g
                            calculdepart2.chiffre4.Text = chiffre3d
                        End If
                        calculdepart2.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs the b value of the piece above with this piece's h value (4).
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdepart2.chiffre5.Text = chiffre4b
                        calculdepart2.chiffre6.Text = chiffre1h
                        calculdepart2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculdepart2.chiffre5.Text = chiffre4b
                            calculdepart2.chiffre6.Text = chiffre1h
                        Else
                            calculdepart2.chiffre5.Text = chiffre1h
                            calculdepart2.chiffre6.Text = chiffre4b
                        End If
                        calculdepart2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdepart2.chiffre5.Text = chiffre4b
                            calculdepart2.chiffre6.Text = chiffre1h
                        Else
                            calculdepart2.chiffre5.Text = chiffre1h
                            calculdepart2.chiffre6.Text = chiffre4b
                        End If
                        calculdepart2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculdepart2.chiffre5.Text = chiffre4b
                            calculdepart2.chiffre6.Text = chiffre1h
                        Else
                            calculdepart2.chiffre5.Text = chiffre1h
                            calculdepart2.chiffre6.Text = chiffre4b
                        End If
                        calculdepart2.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows are blanked and their result boxes disabled, as in the first
                ' window.
                If trd2 = 0 Then
                    calculdepart2.chiffre3.Text = "/"
                    calculdepart2.chiffre4.Text = "/"
                    calculdepart2.resultat2.Text = "/"
                    calculdepart2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculdepart2.chiffre5.Text = "/"
                    calculdepart2.chiffre6.Text = "/"
                    calculdepart2.resultat3.Text = "/"
                    calculdepart2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculdepart2.total.Text = "/"
                    calculdepart2.total.Enabled = False
                End If
                ' Multiplier labels go only on rows that hold operands.
                If chiffremultiple = 1 Then
                    calculdepart2.m1.Text = nombrechiffre & " x"
                    calculdepart2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdepart2.m3.Text = nombrechiffre & " x"
                        calculdepart2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculdepart2.m5.Text = nombrechiffre & " x"
                        calculdepart2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' This is the third case, tried only when neither horizontal anchor was found. The piece
        ' attaches 53 pixels below a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit above socle1 applies.
                            If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's b side faces this piece, so the "b" key is
                                ' used.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is the spot 53 pixels under the anchor at the same
                                ' Left. Example: anchor at Top 200, Left 130 and a drop at Top
                                ' 247, Left 134 gives 247 − 200 − 53 = −6 and a Left gap of 4. The
                                ' piece snaps to (130, 253).
                                If triangle38_6.Top - ctrl.Top - 53 <= 10 And triangle38_6.Top - ctrl.Top - 53 >= -10 And triangle38_6.Left - ctrl.Left <= 10 And triangle38_6.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor's b value is copied before later chiffrage
                                        ' calls overwrite chiffreb.
                                        chiffre2b = chiffreb
                                        triangle38_6.Top = ctrl.Top + 53
                                        triangle38_6.Left = ctrl.Left
                                        triangle38_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks the side neighbors next: first a piece exactly 30 pixels to the left,
            ' whose d side must carry code 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle38_6.Left - 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then a piece exactly 30 pixels to the right, whose g side must carry code 2 or 4.
            ' Its value goes into row three here, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle38_6.Left + 30 = ctrl3.Left And triangle38_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check against placed even-suffix pieces runs whether or not this case
            ' found an anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                    triangle38_6.Enabled = True
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    triangle38_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one of this window pairs the upper anchor's b value with this piece's h value
            ' (4).
            If trg3 = 1 Then
                Dim calculdepart3 As New calculseul
                calculdepart3.Show()
                If operation = 1 Then
                    calculdepart3.chiffre1.Text = chiffre2b
                    calculdepart3.chiffre2.Text = chiffre1h
                    calculdepart3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first for subtraction; with chiffre2b = 2 the row
                    ' reads 4 − 2.
                    If chiffre2b > chiffre1h Then
                        calculdepart3.chiffre1.Text = chiffre2b
                        calculdepart3.chiffre2.Text = chiffre1h
                    Else
                        calculdepart3.chiffre1.Text = chiffre1h
                        calculdepart3.chiffre2.Text = chiffre2b
                    End If
                    calculdepart3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdepart3.chiffre1.Text = chiffre2b
                        calculdepart3.chiffre2.Text = chiffre1h
                    Else
                        calculdepart3.chiffre1.Text = chiffre1h
                        calculdepart3.chiffre2.Text = chiffre2b
                    End If
                    calculdepart3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculdepart3.chiffre1.Text = chiffre2b
                        calculdepart3.chiffre2.Text = chiffre1h
                    Else
                        calculdepart3.chiffre1.Text = chiffre1h
                        calculdepart3.chiffre2.Text = chiffre2b
                    End If
                    calculdepart3.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbor's d value with this piece's g value (9).
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculdepart3.chiffre3.Text = chiffre3d
                        calculdepart3.chiffre4.Text = chiffre1g
                        calculdepart3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdepart3.chiffre3.Text = chiffre3d
                            calculdepart3.chiffre4.Text = chiffre1g
                        Else
                            calculdepart3.chiffre3.Text = chiffre1g
                            calculdepart3.chiffre4.Text = chiffre3d
                        End If
                        calculdepart3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdepart3.chiffre3.Text = chiffre3d
                            calculdepart3.chiffre4.Text = chiffre1g
                        Else
                            calculdepart3.chiffre3.Text = chiffre1g
                            calculdepart3.chiffre4.Text = chiffre3d
                        End If
                        calculdepart3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdepart3.chiffre3.Text = chiffre3d
                            calculdepart3.chiffre4.Text = chiffre1g
                        Else
                            calculdepart3.chiffre3.Text = chiffre1g
                            calculdepart3.chiffre4.Text = chiffre3d
                        End If
                        calculdepart3.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs the right neighbor's g value with this piece's d value (8).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculdepart3.chiffre5.Text = chiffre4g
                        calculdepart3.chiffre6.Text = chiffre1d
                        calculdepart3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculdepart3.chiffre5.Text = chiffre4g
                            calculdepart3.chiffre6.Text = chiffre1d
                        Else
                            calculdepart3.chiffre5.Text = chiffre1d
                            calculdepart3.chiffre6.Text = chiffre4g
                        End If
                        calculdepart3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdepart3.chiffre5.Text = chiffre4g
                            calculdepart3.chiffre6.Text = chiffre1d
                        Else
                            calculdepart3.chiffre5.Text = chiffre1d
                            calculdepart3.chiffre6.Text = chiffre4g
                        End If
                        calculdepart3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculdepart3.chiffre5.Text = chiffre4g
                            calculdepart3.chiffre6.Text = chiffre1d
                        Else
                            calculdepart3.chiffre5.Text = chiffre1d
                            calculdepart3.chiffre6.Text = chiffre4g
                        End If
                        calculdepart3.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbors leave their rows as "/" with disabled result boxes.
                If trd3 = 0 Then
                    calculdepart3.chiffre3.Text = "/"
                    calculdepart3.chiffre4.Text = "/"
                    calculdepart3.resultat2.Text = "/"
                    calculdepart3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculdepart3.chiffre5.Text = "/"
                    calculdepart3.chiffre6.Text = "/"
                    calculdepart3.resultat3.Text = "/"
                    calculdepart3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculdepart3.total.Text = "/"
                    calculdepart3.total.Enabled = False
                End If
                ' Multiplier labels are applied only to filled rows.
                If chiffremultiple = 1 Then
                    calculdepart3.m1.Text = nombrechiffre & " x"
                    calculdepart3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculdepart3.m3.Text = nombrechiffre & " x"
                        calculdepart3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculdepart3.m5.Text = nombrechiffre & " x"
                        calculdepart3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' If no case found an anchor, the piece returns to triangle38_1's position. This also
        ' covers drops made too close to socle1.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_6.Top = triangle38_1.Top
            triangle38_6.Left = triangle38_1.Left
        End If
        ' At most one case can succeed per drop, so the counter rises by exactly one on success.
        ' The integer is written into compteur.Text through implicit conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
