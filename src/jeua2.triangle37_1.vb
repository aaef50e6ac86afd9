' Handles the release of the mouse over one draggable triangle piece on a board panel. It snaps
' the piece next to a piece already placed there and turns the values on the touching sides into
' arithmetic exercises. The handler looks for an anchor piece in three spots, each tried only if
' the earlier ones found nothing: anchor on the left, then on the right, then below. It then
' checks the remaining neighbours at exact grid offsets of 30 pixels across and 53 pixels down.
' Colour codes fetched through couleur_triangle decide whether two sides may touch, and values
' fetched through chiffrage fill a new calculseul window. Any mismatch moves the piece back onto
' the coordinates of its twin control triangle37_2. The tr flags, the chiffre values, operation
' and compteurtriangle are form fields shared with those helpers, which is why the flags are reset
' on every release.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-button path, a release ends in one of two ways. Either the piece is
    ''' snapped, disabled and a calculseul window is open, or the piece is back on triangle37_2's
    ''' coordinates; compteurtriangle rises only in the first case.
    ''' </summary>
    Private Sub triangle37_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_1.MouseUpEvent
        ' In the usual ActiveX mouse convention, button value 2 is the right button. It swaps this
        ' control for triangle37_2, and the handler leaves here, so the placement search below does
        ' not run afterwards.
        If e.button = 2 Then
            triangle37_1.Visible = False
            triangle37_2.Visible = True
            ' BringToFront raises triangle37_2 above any overlapping controls on the panel, so it
            ' is the one drawn on top and hit by the next click.
            triangle37_2.BringToFront()
            Exit Sub
        End If




        ' Only the left button clears _mouseDown. A button other than 1 or 2 still goes through
        ' the whole placement search with _mouseDown left as it was.
        If (e.button = 1) Then
            Me._mouseDown = False
           
        End If
        ' trg1, trg2 and trg3 record which of the three anchor searches succeeded. The trd and trh
        ' flags record whether the side and lower neighbours also matched, and they decide which
        ' rows of the calculseul window are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own three side values. chiffre1g is paired with a neighbour's d value,
        ' chiffre1d with a neighbour's g value, and chiffre1b with an h value.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 1

        ' First anchor search: a placed piece to the left of this one. Names are built as
        ' triangle<a>_<b> for a from 1 to 61 and b in 2, 4, 6, and each of the 183 names is
        ' matched by scanning all of Panel1.Controls.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    ' A disabled control counts as already placed. The Top limit rules out
                    ' controls whose Top is at or below socle1's Top minus one triangle height.
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' "triangle12_4" gives "coul12_4d". couleur is read right after
                            ' couleur_triangle returns, so the code relies on that call to set
                            ' couleur from couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The release spot must lie within 10 pixels, on both axes, of
                            ' (ctrl.Left + 30, ctrl.Top). Example: ctrl at Left 200, Top 100 and a
                            ' release at Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5, so
                            ' the piece snaps to Left 230, Top 100.
                            If triangle37_1.Top - ctrl.Top <= 10 And triangle37_1.Top - ctrl.Top >= -10 And triangle37_1.Left - (ctrl.Left + 30) <= 10 And triangle37_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 1 and 4 are accepted on this side. Colour 4 appears in
                                ' every side check of this handler, so it fits any side.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is given its input through the chiffre field. The
                                    ' result is taken from chiffred here, and from chiffreg or
                                    ' chiffreh in the checks whose names end in g or h.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle37_1.Top = ctrl.Top
                                    triangle37_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same way the
                                    ' searches here recognise other placed pieces.
                                    triangle37_1.Enabled = False
                                    ' The loops keep running after a match. Any later control that
                                    ' also falls inside the window snaps the piece again and
                                    ' overwrites chiffre2d.
                                    trg1 = 1


                                Else

                                    ' A colour mismatch returns the piece to triangle37_2's
                                    ' coordinates and leaves at once. No window opens and the
                                    ' counter does not change.
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left

                                    Exit Sub


                                End If

                            End If
                        End If
                    End If

                Next

            Next

        Next

        ' Side check, run only after a snap: the neighbour exactly 30 pixels to the right at the
        ' same Top. Exact equality works because the snap put the piece on the grid.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The right-hand neighbour's g side faces this piece and is
                                ' accepted with colour 3 or 4. Its value goes to chiffre3g, which
                                ' the window pairs with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: after a snap to Left 230, Top 100, only a placed
                                ' control at Left 260, Top 100 qualifies.
                                If triangle37_1.Left + 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else

                                        ' A mismatch undoes the snap: the position goes back to
                                        ' triangle37_2 and Enabled is restored, so the piece
                                        ' counts as loose again.
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        triangle37_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour check: the piece exactly 53 pixels lower at the same Left, whose h
        ' colour must be 2 or 4. Its value becomes chiffre4h, paired with chiffre1b. Example: at
        ' Top 100, the check looks for a control at Top 153.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle37_1.Top + 53 = ctrl3.Top And triangle37_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else

                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        triangle37_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check, run whether or not a snap happened. If a disabled control with an odd
        ' suffix (1, 3 or 5) sits at exactly the same Top and Left, the drop is refused.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle37_1 itself has suffix 1 and is in the scanned names, so the
                            ' name test keeps the piece from matching its own position.
                            If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And ctrl4.Name <> "triangle37_1" Then
                                triangle37_1.Enabled = True

                                triangle37_1.Top = triangle37_2.Top
                                triangle37_1.Left = triangle37_2.Left
                                triangle37_1.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' Opens one calculseul window for this placement. The first row pairs the anchor's value
        ' with this piece's matching side value.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d = 3 and
                ' chiffre1g = 7 fail the test, so the row shows 7 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 and picks the operand order for multiplication at random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If


                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first. Example: 8 and 2 show as 8 : 2
                ' whichever side the 8 came from.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If
           

            ' The second row is filled only when the right-hand neighbour matched. Otherwise the
            ' blanking step below covers it.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"

                End If
            End If
            ' The third row uses the lower neighbour's chiffre4h against this piece's chiffre1b,
            ' with the same ordering rules as the first row.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If


            End If

           

            ' A missing neighbour row shows "/" in both operands and in its answer box, and the
            ' answer box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, which leaves the first row
            ' as the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Example: nombrechiffre 3 gives "3 x".
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If
        ' Second anchor search, run only if the first found nothing: a placed piece to the right,
        ' with this piece expected about 30 pixels to its left.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' The anchor's g side faces this piece, so colours 3 or 4 are
                                ' accepted. Its value goes to chiffre2g, which the window pairs
                                ' with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 200, Top 100 and a release at Left 165,
                                ' Top 108 give 165 - 170 = -5 and 8, both inside the window, so
                                ' the piece snaps to Left 170, Top 100.
                                If triangle37_1.Top - ctrl.Top <= 10 And triangle37_1.Top - ctrl.Top >= -10 And triangle37_1.Left - (ctrl.Left - 30) <= 10 And triangle37_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_1.Top = ctrl.Top
                                        triangle37_1.Left = ctrl.Left - 30
                                        triangle37_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. It is a form field, and
                                        ' this handler never reads it.
                                        gauche = 1

                                    Else

                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left

                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' With the anchor on the right, the side check looks left for a neighbour exactly 30
            ' pixels away whose d colour is 1 or 4. Its value becomes chiffre3d, paired with
            ' chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: with the piece snapped at Left 170, Top 100, only a
                                    ' control at Left 140, Top 100 qualifies.
                                    If triangle37_1.Left - 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else

                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour check like the one after the first search: 53 pixels down, colour 2
            ' or 4, storing chiffre4h and setting trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle37_1.Top + 53 = ctrl3.Top And triangle37_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else

                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap test as after the first search. The drop is refused if a placed
            ' odd-suffix piece has identical coordinates.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And ctrl4.Name <> "triangle37_1" Then
                                    triangle37_1.Enabled = True

                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    triangle37_1.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next
            ' The window for this path mirrors the first one: chiffre2g with chiffre1d, chiffre3d
            ' with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcu As New calculseul
                calcu.Show()
                If operation = 1 Then
                    calcu.chiffre1.Text = chiffre2g
                    calcu.chiffre2.Text = chiffre1d
                    calcu.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcu.chiffre1.Text = chiffre2g
                        calcu.chiffre2.Text = chiffre1d
                    Else
                        calcu.chiffre1.Text = chiffre1d
                        calcu.chiffre2.Text = chiffre2g
                    End If

                    calcu.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip as in the first window: 1 keeps the anchor's value first, 2
                    ' swaps the two operands.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcu.chiffre1.Text = chiffre2g
                        calcu.chiffre2.Text = chiffre1d
                    Else
                        calcu.chiffre1.Text = chiffre1d
                        calcu.chiffre2.Text = chiffre2g
                    End If


                    calcu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcu.chiffre1.Text = chiffre2g
                        calcu.chiffre2.Text = chiffre1d
                    Else
                        calcu.chiffre1.Text = chiffre1d
                        calcu.chiffre2.Text = chiffre2g
                    End If
                    calcu.signe1.Text = ":"

                End If

                ' The second row uses the left neighbour's chiffre3d against this piece's
                ' chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcu.chiffre3.Text = chiffre3d
                        calcu.chiffre4.Text = chiffre1g
                        calcu.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcu.chiffre3.Text = chiffre3d
                            calcu.chiffre4.Text = chiffre1g
                        Else
                            calcu.chiffre3.Text = chiffre1g
                            calcu.chiffre4.Text = chiffre3d
                        End If
                        calcu.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcu.chiffre5.Text = chiffre4h
                        calcu.chiffre6.Text = chiffre1b
                        calcu.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcu.chiffre5.Text = chiffre4h
                            calcu.chiffre6.Text = chiffre1b
                        Else
                            calcu.chiffre5.Text = chiffre1b
                            calcu.chiffre6.Text = chiffre4h
                        End If
                        calcu.signe3.Text = ":"

                    End If

                End If
              
                ' Blanking and disabling follow the same rules as in the first window, now driven
                ' by trd2 and trh2.
                If trd2 = 0 Then
                    calcu.chiffre3.Text = "/"
                    calcu.chiffre4.Text = "/"
                    calcu.resultat2.Text = "/"
                    calcu.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcu.chiffre5.Text = "/"
                    calcu.chiffre6.Text = "/"
                    calcu.resultat3.Text = "/"
                    calcu.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcu.total.Text = "/"
                    calcu.total.Enabled = False
                End If

                ' The m labels are set only for filled rows, as in the first window.
                If chiffremultiple = 1 Then

                    calcu.m1.Text = nombrechiffre & " x"
                    calcu.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcu.m3.Text = nombrechiffre & " x"
                        calcu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calcu.m5.Text = nombrechiffre & " x"
                        calcu.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If


        ' Third anchor search, run only when neither side search succeeded: a placed piece below,
        ' with this piece expected 53 pixels above it.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's h colour must be 2 or 4, and its value goes to
                                ' chiffre2h, paired with chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' This is the window test centred on Top = ctrl.Top - 53. Example:
                                ' ctrl at Top 200, Left 150 and a release at Top 140, Left 155
                                ' give 140 - 200 + 53 = -7 and 5, so the piece snaps to Top 147,
                                ' Left 150.
                                If triangle37_1.Top - ctrl.Top + 53 <= 10 And triangle37_1.Top - ctrl.Top + 53 >= -10 And triangle37_1.Left - ctrl.Left <= 10 And triangle37_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle37_1.Top = ctrl.Top - 53
                                        triangle37_1.Left = ctrl.Left
                                        triangle37_1.Enabled = False
                                        trg3 = 1


                                    Else

                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Left neighbour check like the second search's: exactly 30 pixels left, d colour 1 or
            ' 4, filling chiffre3d and setting trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_1.Left - 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else

                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Right neighbour check at Left + 30 with a g colour of 3 or 4. A match stores
            ' chiffre3g and sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_1.Left + 30 = ctrl3.Left And triangle37_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else

                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap test once more, now for the position snapped above the anchor.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And ctrl4.Name <> "triangle37_1" Then
                                    triangle37_1.Enabled = True

                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    triangle37_1.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next


            ' The window for this path puts chiffre2h with chiffre1b in the first row, chiffre3d
            ' with chiffre1g in the second and chiffre4h with chiffre1b in the third.
            If trg3 = 1 Then

                Dim calculus As New calculseul
                calculus.Show()

                If operation = 1 Then
                    calculus.chiffre1.Text = chiffre2h
                    calculus.chiffre2.Text = chiffre1b
                    calculus.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculus.chiffre1.Text = chiffre2h
                        calculus.chiffre2.Text = chiffre1b
                    Else
                        calculus.chiffre1.Text = chiffre1b
                        calculus.chiffre2.Text = chiffre2h
                    End If

                    calculus.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculus.chiffre1.Text = chiffre2h
                        calculus.chiffre2.Text = chiffre1b
                    Else
                        calculus.chiffre1.Text = chiffre1b
                        calculus.chiffre2.Text = chiffre2h
                    End If


                    calculus.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculus.chiffre1.Text = chiffre2h
                        calculus.chiffre2.Text = chiffre1b
                    Else
                        calculus.chiffre1.Text = chiffre1b
                        calculus.chiffre2.Text = chiffre2h
                    End If
                    calculus.signe1.Text = ":"

                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculus.chiffre3.Text = chiffre3d
                        calculus.chiffre4.Text = chiffre1g
                        calculus.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculus.chiffre3.Text = chiffre3d
                            calculus.chiffre4.Text = chiffre1g
                        Else
                            calculus.chiffre3.Text = chiffre1g
                            calculus.chiffre4.Text = chiffre3d
                        End If
                        calculus.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculus.chiffre3.Text = chiffre3d
                            calculus.chiffre4.Text = chiffre1g
                        Else
                            calculus.chiffre3.Text = chiffre1g
                            calculus.chiffre4.Text = chiffre3d
                        End If
                        calculus.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculus.chiffre3.Text = chiffre3d
                            calculus.chiffre4.Text = chiffre1g
                        Else
                            calculus.chiffre3.Text = chiffre1g
                            calculus.chiffre4.Text = chiffre3d
                        End If
                        calculus.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculus.chiffre5.Text = chiffre4h
                        calculus.chiffre6.Text = chiffre1b
                        calculus.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculus.chiffre5.Text = chiffre4h
                            calculus.chiffre6.Text = chiffre1b
                        Else
                            calculus.chiffre5.Text = chiffre1b
                            calculus.chiffre6.Text = chiffre4h
                        End If
                        calculus.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculus.chiffre5.Text = chiffre4h
                            calculus.chiffre6.Text = chiffre1b
                        Else
                            calculus.chiffre5.Text = chiffre1b
                            calculus.chiffre6.Text = chiffre4h
                        End If
                        calculus.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculus.chiffre5.Text = chiffre4h
                            calculus.chiffre6.Text = chiffre1b
                        Else
                            calculus.chiffre5.Text = chiffre1b
                            calculus.chiffre6.Text = chiffre4h
                        End If
                        calculus.signe3.Text = ":"

                    End If
                End If
             
                ' Rows without a matching neighbour are blanked and disabled, as in the other two
                ' windows.
                If trd3 = 0 Then
                    calculus.chiffre3.Text = "/"
                    calculus.chiffre4.Text = "/"
                    calculus.resultat2.Text = "/"
                    calculus.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculus.chiffre5.Text = "/"
                    calculus.chiffre6.Text = "/"
                    calculus.resultat3.Text = "/"
                    calculus.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculus.total.Text = "/"
                    calculus.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculus.m1.Text = nombrechiffre & " x"
                    calculus.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calculus.m3.Text = nombrechiffre & " x"
                        calculus.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calculus.m5.Text = nombrechiffre & " x"
                        calculus.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If




        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each later search runs only when
        ' the earlier ones failed. One placement therefore adds exactly one to compteurtriangle,
        ' and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No anchor was found, so the piece returns to triangle37_2's coordinates. Enabled is left
        ' alone because no step in this call disabled the piece without also setting a trg flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then


            triangle37_1.Top = triangle37_2.Top
            triangle37_1.Left = triangle37_2.Left

        End If
 

    End Sub

End Class
