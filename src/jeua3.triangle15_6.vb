' Handles the mouse release of the triangle15_6 piece. It tests whether the piece was dropped
' beside or below an already placed piece whose touching edge colour is accepted. If so, it snaps
' and locks the piece there, then opens a calculseul sheet filled from the numbers on the touching
' edges. Three placement cases are tried in order: 30 px to the right of a placed piece, 30 px to
' its left, or 53 px below it. Each case then looks for further neighbours at exact offsets and
' bounces the piece if a locked even-suffix piece already sits on the same spot. All results pass
' through class fields: the trg/trd/trh flags, couleur read after couleur_triangle(), chiffre
' values read after chiffrage(), operation, chiffremultiple, nombrechiffre and compteurtriangle.
' Enabled = False marks a placed piece, both when this piece is locked and when the scans pick
' neighbours.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns nothing; its effects are this piece's position and Enabled state, the shared chiffre
    ''' and flag fields, at most one new calculseul window and the compteur counter. The right-click
    ''' exit happens before the flags below are reset, so they keep the values left by the previous
    ''' release.
    ''' </summary>
    Private Sub triangle15_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_6.MouseUpEvent
        ' The right button hides this piece and shows triangle15_1 instead. The snap logic below
        ' does not run afterwards.
        If e.button = 2 Then
            triangle15_6.Visible = False
            triangle15_1.Visible = True
            triangle15_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; any other button that is not 2 still runs the
        ' whole snap logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If


        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece's three edges; each is paired with the matching neighbour
        ' value in one row of the calculseul sheet.
        chiffre1g = 4
        chiffre1d = 4
        chiffre1h = 5

        ' Case one: 61 groups times the odd suffixes 1, 3 and 5 give 183 candidate names. Each
        ' name is compared against every control in Panel1, and the scan keeps going after a snap,
        ' so a later match in range overwrites the position and chiffre2d.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                ' For example a = 15, b = 3 builds "triangle15_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only locked pieces count as anchors, and the drop must be above a line
                        ' one triangle1_1 height over socle1; e.g. if socle1.Top were 500 and that
                        ' height 53, the piece's Top must be below 447.
                        If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle15_3" gives "15_3" and couleur1 becomes "coul15_3d";
                            ' couleur is read right after couleur_triangle() runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Window of ±10 px around the spot 30 px right of the anchor: anchor
                            ' at Left 100, Top 200 and a drop at Left 135, Top 195 give 135 − 130
                            ' = 5 and 195 − 200 = −5, both inside, so it matches.
                            If triangle15_6.Top - ctrl.Top <= 10 And triangle15_6.Top - ctrl.Top >= -10 And triangle15_6.Left - (ctrl.Left + 30) <= 10 And triangle15_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 1 or 4 accept this contact; any other value
                                ' on a piece in range ends the handler at once, even if another
                                ' candidate would have matched later.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's number is read from chiffred after chiffrage()
                                    ' runs on the same "coul…d" string; it becomes the first
                                    ' operand of row one.
                                    chiffre2d = chiffred
                                    ' Snap to the exact offset so the later neighbour checks,
                                    ' which use strict equality, can line up.
                                    triangle15_6.Top = ctrl.Top
                                    triangle15_6.Left = ctrl.Left + 30
                                    ' Locking marks the piece as placed for these scans, and it is
                                    ' also why the occupancy check must skip triangle15_6 by name.
                                    triangle15_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected contact: the piece goes back to triangle15_1's
                                    ' position and the handler ends, so neither other case runs
                                    ' and the counter does not change.
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' After a snap, a second placed piece exactly 30 px further right on the same row is a
        ' right-hand neighbour; its "g" edge is compared with this piece's chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here because this piece now has snapped
                                ' coordinates; e.g. this piece at Left 130 matches a neighbour at
                                ' Left 160 with the same Top.
                                If triangle15_6.Left + 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                    ' Colour values 2 or 4 accept this side; anything else undoes
                                    ' the whole placement.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored for row two of the sheet, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Undo of the snap: back to triangle15_1's position and
                                        ' re-enabled so the scans no longer treat it as placed;
                                        ' the handler ends before the sheet or counter.
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        triangle15_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Looks for a placed piece exactly 53 px above, whose "b" edge is paired with chiffre1h in
        ' row three.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Top − 53 = ctrl3.Top means the other piece sits one row higher
                                ' with the same Left; e.g. this piece at Top 253 matches one at
                                ' Top 200.
                                If triangle15_6.Top - 53 = ctrl3.Top And triangle15_6.Left = ctrl3.Left Then
                                    ' Colour values 3 or 4 accept this edge; any other value
                                    ' undoes the snap.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Stored for row three, paired with chiffre1h; the second
                                        ' case writes to this same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Same undo as the side-neighbour rejection: restore
                                        ' position and Enabled, then stop before any sheet is
                                        ' built.
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        triangle15_6.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Occupancy check over the even suffixes 2, 4 and 6. It runs even when case one did not
        ' snap, so a locked even piece at the unmoved position also bounces the piece.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle15_6 is itself one of the scanned names (h = 15, i = 6) and
                            ' is disabled after a snap, so without the name test it would always
                            ' collide with itself.
                            If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then
                                triangle15_6.Enabled = True
                                triangle15_6.Top = triangle15_1.Top
                                triangle15_6.Left = triangle15_1.Left
                                triangle15_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Case one succeeded: a fresh calculseul window is created and shown on every successful
        ' drop, and row one always uses chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other value leaves row
            ' one's operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the operand that compares greater goes first; chiffre2d 3
                ' against chiffre1g 4 shows 4 then 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication shows the two factors in random order.
                Randomize()
                ' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2 with
                ' about even odds.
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
                ' Division also puts the operand that compares greater first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two is filled only when the right-hand neighbour matched, pairing its chiffre3g
            ' with this piece's chiffre1d under the same sign rules.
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
            ' Row three is filled only when the piece above matched, pairing chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' Without a right-hand neighbour, row two shows "/" and its answer box is disabled so
            ' it cannot be filled in.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' The same placeholder treatment for row three when no piece lies above.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total stays enabled while at least one extra row exists; it is disabled only
            ' when row one is the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre and " x" in front,
            ' on row one always and on the other rows only when they have real operands.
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

        ' Case two runs only when case one found no anchor, because every rejection in case one
        ' has already left the handler.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same locked-anchor and height test as case one, but the anchor's "g"
                            ' colour is read.
                            If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window of ±10 px around the spot 30 px left of the anchor:
                                ' anchor at Left 100 and a drop at Left 65 give 65 − 70 = −5,
                                ' which is inside.
                                If triangle15_6.Top - ctrl.Top <= 10 And triangle15_6.Top - ctrl.Top >= -10 And triangle15_6.Left - (ctrl.Left - 30) <= 10 And triangle15_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour values 2 or 4 accept this contact; any other value
                                    ' sends the piece back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's number, read from chiffreg, becomes row
                                        ' one's first operand, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle15_6.Top = ctrl.Top
                                        triangle15_6.Left = ctrl.Left - 30
                                        triangle15_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this case of the handler; the
                                        ' other cases never set or clear it here.
                                        gauche = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' After a case-two snap, a placed piece exactly 30 px further left is checked through
            ' its "d" edge and paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With this piece at Left 70, a neighbour at Left 40 on the
                                    ' same Top matches.
                                    If triangle15_6.Left - 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                        ' Colour values 1 or 4 accept this side; any other value
                                        ' restores position and Enabled and stops.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Same check as in case one for a placed piece exactly 53 px above, feeding chiffre4b
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle15_6.Top - 53 = ctrl3.Top And triangle15_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Same occupancy check as in case one, again skipping triangle15_6 by name; it runs
            ' even if case two did not snap.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then
                                    triangle15_6.Enabled = True
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    triangle15_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Case-two sheet: row one pairs chiffre2g with chiffre1d, row two chiffre3d with
            ' chiffre1g, row three chiffre4b with chiffre1h, with the same sign and ordering rules
            ' as case one.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        ' Subtraction keeps the operand that compares greater first, as in every
                        ' row.
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' Random factor order again: mul is 1 or 2.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Rows two and three and the total get "/" placeholders and disabled boxes when
                ' their neighbours are missing, as in case one.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier prefixes follow the same rule as in case one, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Case three runs only when neither side placement snapped: the piece is tested as hanging
        ' 53 px below a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same locked-anchor and height test; here the anchor's "b" colour is
                            ' read.
                            If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window of ±10 px around 53 px below the anchor: anchor at Top
                                ' 200, Left 100 and a drop at Top 258, Left 95 give 258 − 200 − 53
                                ' = 5 and −5, so the piece snaps to Top 253, Left 100.
                                If triangle15_6.Top - ctrl.Top - 53 <= 10 And triangle15_6.Top - ctrl.Top - 53 >= -10 And (triangle15_6.Left - ctrl.Left <= 10 And triangle15_6.Left - ctrl.Left >= -10) Then
                                    ' Colour values 3 or 4 accept the contact; any other value
                                    ' sends the piece back and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor's number becomes row one's first operand,
                                        ' paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle15_6.Top = ctrl.Top + 53
                                        triangle15_6.Left = ctrl.Left
                                        triangle15_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' In case three both extra neighbours are side pieces on the new row: one 30 px to the
            ' left ("d" edge) and one 30 px to the right ("g" edge).
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Left − 30 equal to the neighbour's Left on the same Top:
                                    ' this piece at Left 100 matches a neighbour at Left 70.
                                    If triangle15_6.Left - 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                        ' Colour values 1 or 4 accept; otherwise the snap is
                                        ' undone and the handler stops.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Unlike cases one and two, row three here comes from the right-hand side piece, not
            ' from a piece above.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Left + 30 equal to the neighbour's Left: this piece at Left
                                    ' 100 matches one at Left 130.
                                    If triangle15_6.Left + 30 = ctrl3.Left And triangle15_6.Top = ctrl3.Top Then
                                        ' Colour values 2 or 4 accept; otherwise the snap is
                                        ' undone and the handler stops.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Same occupancy check as the other cases, skipping triangle15_6 by name.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then
                                    triangle15_6.Enabled = True
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    triangle15_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Case-three sheet: row one pairs chiffre2b with chiffre1h, row two chiffre3d with
            ' chiffre1g, and row three chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row two uses the left-hand side piece under the same sign and ordering rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the right-hand side piece, ordered against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Missing side neighbours get "/" placeholders and disabled answer boxes; the
                ' total is disabled only when both are missing.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier prefixes follow trd3 and trh3 as in the other cases.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No case snapped: the piece returns to triangle15_1's position. Enabled is not touched
        ' here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_6.Top = triangle15_1.Top
            triangle15_6.Left = triangle15_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows it in compteur. Every
        ' rejection path exits earlier, so bounced drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
