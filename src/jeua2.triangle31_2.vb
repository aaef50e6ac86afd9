' Handles the release of the draggable piece triangle31_2 inside Panel1: a right-button release
' swaps it for triangle31_3, and any other release tries to snap it against a triangle already
' placed, which is one marked by Enabled = False. Three anchoring attempts are made in order: 30
' pixels right of a placed triangle, 30 pixels left of one, then 53 pixels below one. Each later
' attempt runs only when the earlier ones did not snap. Each edge contact is accepted only if
' couleur, read after couleur_triangle is called with the name in couleur1, is in the set allowed
' for that edge suffix; a mismatch sends the piece back to triangle31_1's position and ends the
' handler. On success the values read through chiffrage are paired with this piece's own fixed
' values in a new calculseul form, and compteurtriangle goes up by one.
Imports quaderen.Module2

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every exit before the end of this handler leaves the result form unopened and the counter
    ''' unchanged, so a drop counts only if it passes every check in its attempt.
    ''' </summary>
    Private Sub triangle31_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_2.MouseUpEvent
        '-------------------------rotation--------------------------------
        If e.button = 2 Then
            triangle31_2.Visible = False
            triangle31_3.Visible = True
            triangle31_3.BringToFront()
            Exit Sub

        End If
        '-------------------------------------------------------------------------
        If e.button = 1 Then
            ' _mouseDown is cleared only for button 1; a release of any button other than 1 or 2
            ' still runs the placement logic below with the drag state left as it was.
            _mouseDown = False
        End If
        ' The trg flags record whether attempt 1, 2 or 3 snapped, and the matching trd and trh
        ' flags whether that attempt's two further neighbours matched. All nine start at 0 so that
        ' only this release's matches reach the result form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own three values, one per suffix, fixed for triangle31_2. In every attempt
        ' a neighbour's value is paired with the piece value of the opposite suffix: a neighbour's
        ' d value with chiffre1g, a g value with chiffre1d, and a b value with chiffre1h.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 2

        '--------------------------placement sur un triangle---------------------------
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate anchor must be disabled, the mark this handler also gives
                        ' the piece when it snaps. The piece must also be higher than socle1.Top
                        ' minus one triangle1_1 height: with socle1.Top 500 and height 53, the
                        ' piece's Top must be below 447.
                        If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter prefix "triangle", so
                            ' triangle12_3 gives coul12_3d. The trailing letter selects which edge
                            ' of the candidate is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test with a 10-pixel tolerance on each axis around the spot 30
                            ' pixels right of the candidate. For example, a candidate at Left 100,
                            ' Top 200 and the piece at Left 137, Top 205 give differences of 7 and
                            ' 5, both in range, so the piece snaps to Left 130, Top 200.
                            If triangle31_2.Top - ctrl.Top <= 10 And triangle31_2.Top - ctrl.Top >= -10 And (triangle31_2.Left - (ctrl.Left + 30) <= 10 And triangle31_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d edge accepts couleur 1 or 4; elsewhere in this handler a g
                                ' edge accepts 3 or 4 and a b edge 2 or 4. Value 4 is therefore
                                ' accepted on every edge.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with the name in chiffre, and its value
                                    ' is taken from chiffred right after the call. chiffre2d keeps
                                    ' it for the first pair of the result form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour checks
                                    ' below use strict equality instead of a tolerance.
                                    triangle31_2.Top = ctrl.Top
                                    triangle31_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so the scans of later
                                    ' drops treat it like any other placed triangle.
                                    triangle31_2.Enabled = False
                                    ' trg1 = 1 both unlocks the two neighbour checks and keeps
                                    ' attempts 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor puts the piece back at
                                    ' triangle31_1's position and stops. Enabled was not changed
                                    ' yet, so it is left as is.
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next
        '--------------------------chiffrage--------------------------------------


        If trg1 = 1 Then
            ' Second check, only after a snap: the placed triangle exactly 30 pixels right of the
            ' snapped piece, at the same Top, must show a g edge with couleur 3 or 4.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only disabled, that is placed, triangles take part, so enabled
                            ' pieces lying around the panel never block or feed a drop.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle31_2.Left + 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second pair of the result form, set
                                        ' against chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong edge on a neighbour undoes the snap. The piece
                                        ' goes back to triangle31_1 and is re-enabled so it can be
                                        ' dragged again, and the handler ends before any form or
                                        ' counter update even though trg1 is already 1.
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        triangle31_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Third check: the triangle whose Top is exactly 53 pixels above the snapped piece, with
        ' the same Left, must show a b edge with couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle31_2.Top - 53 = ctrl3.Top And triangle31_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third pair, set against chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same undo as for the second neighbour: back to
                                        ' triangle31_1's spot, re-enabled, and exit.
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        triangle31_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        '-----------------remise à zéro si chiffre non vert ------------------------

        For h = 1 To 61
            ' The occupancy check scans the even-numbered names _2, _4 and _6. This loop runs
            ' whether or not the piece snapped.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' If a placed even-numbered piece already sits on exactly the same
                            ' spot, the drop is refused. The name test stops triangle31_2, which
                            ' is itself disabled after a snap, from matching itself.
                            If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then
                                triangle31_2.Enabled = True
                                triangle31_2.Top = triangle31_1.Top
                                triangle31_2.Left = triangle31_1.Left
                                ' Setting Enabled both before and after the move means the refused
                                ' piece always ends up draggable.
                                triangle31_2.Enabled = True

                                ' Leaving here skips the result form and the counter, even when
                                ' every colour check above passed.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '------------------------calcul 3 chiffres------------------------------------
        If trg1 = 1 Then
            ' One calculseul form is created per accepted drop. Attempts 2 and 3 run only when
            ' trg1 is 0, so at most one form opens per release.
            Dim res As New calculseul
            res.Show()
            ' operation selects the sign: 1 for "+", 2 for "-", 3 for "x", 4 for ":". Any other
            ' value leaves this pair's operands and sign unset.
            If operation = 1 Then
                res.chiffre1.Text = chiffre2d
                res.chiffre2.Text = chiffre1g
                res.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first. For example, chiffre2d 5 and
                ' chiffre1g 8 make 5 > 8 false, so the form shows 8 - 5. Equal values take the
                ' Else branch.
                If chiffre2d > chiffre1g Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g

                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d

                End If
                res.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is always 1 or 2. A Rnd of
                ' 0.7 gives Int(2.4) = 2, putting the piece's value first; the order of the
                ' factors is therefore random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g

                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d
                End If


                res.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger value first, as subtraction does. With equal
                ' values either branch gives the same pair.
                If chiffre2d > chiffre1g Then

                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g

                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d

                End If
                res.signe1.Text = ":"


            End If
            ' The second pair is filled only when the neighbour on that side matched. It follows
            ' the same ordering rule per operation as the first pair.
            If trd1 = 1 Then
                If operation = 1 Then

                    res.chiffre3.Text = chiffre3g
                    res.chiffre4.Text = chiffre1d
                    res.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g

                    End If
                    res.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d

                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g
                    End If

                    res.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g

                    End If
                    res.signe2.Text = ":"

                End If
            End If
            ' Third pair: the vertical neighbour's chiffre4b against chiffre1h, with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then

                    res.chiffre5.Text = chiffre4b
                    res.chiffre6.Text = chiffre1h
                    res.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        res.chiffre5.Text = chiffre4b
                        res.chiffre6.Text = chiffre1h
                    Else
                        res.chiffre5.Text = chiffre1h
                        res.chiffre6.Text = chiffre4b

                    End If
                    res.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre5.Text = chiffre4b
                        res.chiffre6.Text = chiffre1h

                    Else
                        res.chiffre5.Text = chiffre1h
                        res.chiffre6.Text = chiffre4b
                    End If
                    res.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        res.chiffre5.Text = chiffre4b
                        res.chiffre6.Text = chiffre1h
                    Else
                        res.chiffre5.Text = chiffre1h
                        res.chiffre6.Text = chiffre4b

                    End If
                    res.signe3.Text = ":"

                End If
            End If

            '-------------------------------------------------------------------------
            If trd1 = 0 Then
                ' A missing second neighbour is shown as "/" in both operand boxes and in its
                ' result box, which is disabled so it cannot be filled in.
                res.chiffre3.Text = "/"
                res.chiffre4.Text = "/"
                res.resultat2.Text = "/"
                res.resultat2.Enabled = False
            End If
            ' Same treatment for a missing third neighbour, using resultat3.
            If trh1 = 0 Then
                res.chiffre5.Text = "/"
                res.chiffre6.Text = "/"
                res.resultat3.Text = "/"
                res.resultat3.Enabled = False
            End If

            ' When only the anchor pair exists, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                res.total.Text = "/"
                res.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets nombrechiffre followed by " x" as
            ' a prefix, e.g. "3 x" when nombrechiffre is 3. m1 and m2 belong to the first pair and
            ' are always set; m3 to m6 are set only for pairs that exist.
            If chiffremultiple = 1 Then
                res.m1.Text = nombrechiffre & " x"
                res.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    res.m3.Text = nombrechiffre & " x"
                    res.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    res.m5.Text = nombrechiffre & " x"
                    res.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        'calcul du deuxième triangle si pas de calcul du premier

        If trg1 = 0 Then
            ' Second anchoring attempt, reached only when the first did not snap. It is the same
            ' scan, but the piece goes 30 pixels left of the candidate and the candidate's g edge
            ' must have couleur 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Mirrors the first tolerance test around ctrl.Left - 30. A
                                ' candidate at Left 100 and the piece at Left 64 give 64 - 70 =
                                ' -6, which is in range.
                                If triangle31_2.Top - ctrl.Top <= 10 And triangle31_2.Top - ctrl.Top >= -10 And (triangle31_2.Left - (ctrl.Left - 30) <= 10 And triangle31_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_2.Top = ctrl.Top
                                        triangle31_2.Left = ctrl.Left - 30
                                        triangle31_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side snap and is
                                        ' not read anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        ' Mismatch on the anchor: the piece returns to
                                        ' triangle31_1's spot, with trg2 still 0.
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour checked here is the one 30 pixels further left
                                    ' of the snapped piece, at the same Top. Its d edge must have
                                    ' couleur 1 or 4, and its value goes to chiffre3d.
                                    If triangle31_2.Left - 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A failed neighbour undoes the left snap, re-enables
                                            ' the piece and ends the handler.
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Same vertical check as in the first attempt: the triangle 53
                                    ' pixels above, with the same Left, must have a b edge with
                                    ' couleur 2 or 4.
                                    If triangle31_2.Top - 53 = ctrl3.Top And triangle31_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            '-----------------remise à zéro si chiffre non vert ------------------------

            For h = 1 To 61
                ' Same occupancy refusal as after the first attempt, applied to the left-snapped
                ' position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then
                                    triangle31_2.Enabled = True
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    triangle31_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '------------------------calcul 3 chiffres second triangle------------------------------------
            If trg2 = 1 Then
                ' Attempt 2's result form. The anchor's chiffre2g pairs with chiffre1d, chiffre3d
                ' with chiffre1g, and chiffre4b with chiffre1h.
                Dim res As New calculseul
                res.Show()
                If operation = 1 Then
                    res.chiffre1.Text = chiffre2g
                    res.chiffre2.Text = chiffre1d
                    res.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction: chiffre2g 9 and chiffre1d 2 give 9 - 2.
                    If chiffre2g > chiffre1d Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d

                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g

                    End If
                    res.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same coin flip as before: 1 puts the neighbour's value first, 2 puts the
                    ' piece's value first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d

                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g
                    End If


                    res.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d

                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g

                    End If
                    res.signe1.Text = ":"

                End If

                '-------------------------------------------------------------------------
                If trd2 = 1 Then
                    If operation = 1 Then

                        res.chiffre3.Text = chiffre3d
                        res.chiffre4.Text = chiffre1g
                        res.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d

                        End If
                        res.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g

                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If

                        res.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d

                        End If
                        res.signe2.Text = ":"

                    End If
                End If
                ' The third pair appears only when the neighbour above matched.
                If trh2 = 1 Then
                    If operation = 1 Then

                        res.chiffre5.Text = chiffre4b
                        res.chiffre6.Text = chiffre1h
                        res.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            res.chiffre5.Text = chiffre4b
                            res.chiffre6.Text = chiffre1h
                        Else
                            res.chiffre5.Text = chiffre1h
                            res.chiffre6.Text = chiffre4b

                        End If
                        res.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre5.Text = chiffre4b
                            res.chiffre6.Text = chiffre1h

                        Else
                            res.chiffre5.Text = chiffre1h
                            res.chiffre6.Text = chiffre4b
                        End If
                        res.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            res.chiffre5.Text = chiffre4b
                            res.chiffre6.Text = chiffre1h
                        Else
                            res.chiffre5.Text = chiffre1h
                            res.chiffre6.Text = chiffre4b

                        End If
                        res.signe3.Text = ":"

                    End If
                End If

                '-------------------------------------------------------------------------
                If trd2 = 0 Then
                    res.chiffre3.Text = "/"
                    res.chiffre4.Text = "/"
                    res.resultat2.Text = "/"
                    res.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    res.chiffre5.Text = "/"
                    res.chiffre6.Text = "/"
                    res.resultat3.Text = "/"
                    res.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    res.total.Text = "/"
                    res.total.Enabled = False
                End If
                ' The prefix rule is the same as in the first attempt, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    res.m1.Text = nombrechiffre & " x"
                    res.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        res.m3.Text = nombrechiffre & " x"
                        res.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        res.m5.Text = nombrechiffre & " x"
                        res.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        'calcul du troisième triangle s'il n'y aurait pas de calcul au milieu ou devant
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, only when neither horizontal attempt snapped. The piece is matched 53
            ' pixels below a candidate, within 10 pixels on each axis, using the candidate's b
            ' edge with couleur 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a candidate at Top 200, Left 100 and the piece at
                                ' Top 250, Left 104 give 250 - 200 - 53 = -3 and 4, both in range,
                                ' so the piece snaps to Top 253, Left 100.
                                If triangle31_2.Top - ctrl.Top - 53 <= 10 And triangle31_2.Top - ctrl.Top - 53 >= -10 And (triangle31_2.Left - ctrl.Left <= 10 And triangle31_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b becomes the first operand pair's neighbour
                                        ' value, set against chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle31_2.Top = ctrl.Top + 53
                                        triangle31_2.Left = ctrl.Left
                                        triangle31_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        ' Mismatch below the anchor: the piece returns to
                                        ' triangle31_1's spot and trg3 stays 0, so the reset at
                                        ' the end also applies.
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour 30 pixels left of the vertically snapped
                                    ' piece, at the same Top, must show a d edge with couleur 1 or
                                    ' 4; its value goes to chiffre3d.
                                    If triangle31_2.Left - 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The neighbour 30 pixels right, at the same Top, must show a
                                    ' g edge with couleur 3 or 4. This attempt stores its value in
                                    ' chiffre4g, set against chiffre1d.
                                    If triangle31_2.Left + 30 = ctrl3.Left And triangle31_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            ' Undo for a failed right neighbour: back to
                                            ' triangle31_1, re-enabled, exit.
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            '-----------------remise à zéro si chiffre non vert ------------------------

            For h = 1 To 61
                ' Occupancy refusal for the position below the anchor.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then
                                    triangle31_2.Enabled = True
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    triangle31_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '------------------------calcul 3 chiffres------------------------------------
            If trg3 = 1 Then
                ' Attempt 3's result form. chiffre2b pairs with chiffre1h, chiffre3d with
                ' chiffre1g, and chiffre4g with chiffre1d.
                Dim res As New calculseul
                res.Show()
                If operation = 1 Then
                    res.chiffre1.Text = chiffre2b
                    res.chiffre2.Text = chiffre1h
                    res.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first: chiffre2b 1 and chiffre1h 2 give 2 - 1.
                    If chiffre2b > chiffre1h Then
                        res.chiffre1.Text = chiffre2b
                        res.chiffre2.Text = chiffre1h

                    Else
                        res.chiffre1.Text = chiffre1h
                        res.chiffre2.Text = chiffre2b

                    End If
                    res.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre1.Text = chiffre2b
                        res.chiffre2.Text = chiffre1h

                    Else
                        res.chiffre1.Text = chiffre1h
                        res.chiffre2.Text = chiffre2b
                    End If


                    res.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then

                        res.chiffre1.Text = chiffre2b
                        res.chiffre2.Text = chiffre1h

                    Else
                        res.chiffre1.Text = chiffre1h
                        res.chiffre2.Text = chiffre2b

                    End If
                    res.signe1.Text = ":"


                End If
                ' The second pair appears only when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then

                        res.chiffre3.Text = chiffre3d
                        res.chiffre4.Text = chiffre1g
                        res.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d

                        End If
                        res.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g

                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If

                        res.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d

                        End If
                        res.signe2.Text = ":"

                    End If
                End If
                ' The third pair appears only when the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then

                        res.chiffre5.Text = chiffre4g
                        res.chiffre6.Text = chiffre1d
                        res.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            res.chiffre5.Text = chiffre4g
                            res.chiffre6.Text = chiffre1d
                        Else
                            res.chiffre5.Text = chiffre1d
                            res.chiffre6.Text = chiffre4g

                        End If
                        res.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre5.Text = chiffre4g
                            res.chiffre6.Text = chiffre1d

                        Else
                            res.chiffre5.Text = chiffre1d
                            res.chiffre6.Text = chiffre4g
                        End If
                        res.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            res.chiffre5.Text = chiffre4g
                            res.chiffre6.Text = chiffre1d
                        Else
                            res.chiffre5.Text = chiffre1d
                            res.chiffre6.Text = chiffre4g

                        End If
                        res.signe3.Text = ":"

                    End If
                End If

                '-------------------------------------------------------------------------
                If trd3 = 0 Then
                    res.chiffre3.Text = "/"
                    res.chiffre4.Text = "/"
                    res.resultat2.Text = "/"
                    res.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    res.chiffre5.Text = "/"
                    res.chiffre6.Text = "/"
                    res.resultat3.Text = "/"
                    res.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    res.total.Text = "/"
                    res.total.Enabled = False
                End If
                ' Prefixes follow trd3 and trh3 in the same way as the other attempts.
                If chiffremultiple = 1 Then
                    res.m1.Text = nombrechiffre & " x"
                    res.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        res.m3.Text = nombrechiffre & " x"
                        res.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        res.m5.Text = nombrechiffre & " x"
                        res.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        '---------------------remise du triangle---------------------------------

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt snapped, for example when the piece was dropped too low or far from any
            ' placed triangle, so it goes back to triangle31_1's position.
            triangle31_2.Top = triangle31_1.Top
            triangle31_2.Left = triangle31_1.Left
        End If
        '-------------compteuuuuuuuuuurrrrrrrrrrrrrrrr-------------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Reached only when a snap survived every check, because each rejection exits earlier.
            ' compteurtriangle is shared, and its new value is written into compteur.Text.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
