' Handles the release of the movable piece triangle39_2 on Panel1. A right-button release swaps it
' for triangle39_3; any other release tries to snap it beside a placed piece, meaning a disabled
' control named triangle{n}_{1, 3 or 5}. Three snap strategies run in order: right of, left of, or
' below an anchor, and each then checks the piece's other two sides. A side counts only if
' couleur_triangle(), run after couleur1 is set, leaves an allowed couleur, and its number comes
' from chiffrage() after chiffre is set. Success opens a calculseul form and bumps the counter; a
' rejection returns the piece to triangle39_1's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form
#Region "gestion déplacement des triangles avec la souris"
    ''' <summary>
    ''' After the right-button swap, this resets the nine match flags and this piece's three side
    ''' values, then tries the snap strategies. A later strategy runs only if the earlier ones found
    ''' nothing. A piece counts as placed only when its Enabled is False, and every board scan below
    ''' relies on that. All results pass through form-level fields rather than return values, so the
    ''' order of the calls inside each block matters.
    ''' </summary>
    Private Sub triangle39_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_2.MouseUpEvent
        ' Button code 2 hides this piece and shows triangle39_3 in front, and the placement logic
        ' below does not run against triangle39_2.
        If e.button = 2 Then
            triangle39_2.Visible = False
            triangle39_3.Visible = True
            triangle39_3.BringToFront()
            ' Returning here skips the flag reset below, so the trg/trd/trh fields keep their
            ' values from the previous drop.
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown; releases with any other code except 2 still run
        ' the full placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags must start at 0 on every drop. The trg flags record which snap strategy
        ' succeeded, and the trd/trh flags record the two extra sides matched within it. Every
        ' later branch and form row depends only on these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own fixed operands: 3 on its g side, 9 on its d side and 6 on its h side.
        ' Each is paired with a neighbour's value in the calculseul form.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1h = 6
        ' First strategy: find a placed odd-numbered piece whose cell 30 pixels to the right lies
        ' near the drop point. The 61 × 3 = 183 candidate names are each compared against every
        ' control in Panel1, one full pass per name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A drop only counts when the piece's Top is above socle1.Top minus
                        ' triangle1_1's height. For example, with socle1.Top = 500 and a height of
                        ' 53, Top must be under 447, so a piece dropped on or near the base is
                        ' never snapped.
                        If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' example, triangle12_3 gives the key coul12_3d. The check below reads
                            ' couleur only after couleur_triangle() has run with this key in
                            ' couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10-pixel window around (ctrl.Top, ctrl.Left + 30). With
                            ' ctrl at Top 100, Left 200, a drop at Top 106, Left 238 differs by 6
                            ' and 8 and is accepted; a drop at Left 241 differs by 11 and is not.
                            If triangle39_2.Top - ctrl.Top <= 10 And triangle39_2.Top - ctrl.Top >= -10 And triangle39_2.Left - (ctrl.Left + 30) <= 10 And triangle39_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only couleur 2 or 4 is accepted. Any other value
                                ' inside the window sends the piece back to triangle39_1's
                                ' position and ends the handler with no form and no count.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage() is run with chiffre set to the same key as
                                    ' couleur1, and the neighbour's number is then read from
                                    ' chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping replaces the rough drop position with the exact
                                    ' cell. The exact-equality neighbour and overlap checks below
                                    ' depend on this. Disabling the piece marks it as placed for
                                    ' later scans.
                                    triangle39_2.Top = ctrl.Top
                                    triangle39_2.Left = ctrl.Left + 30
                                    triangle39_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The g side of a placed odd piece exactly 30 pixels to the right at the same Top must
        ' show couleur 3 or 4. A mismatch undoes the snap, re-enables the piece and exits. If no
        ' such piece exists, trd1 stays at 0, which is allowed.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only works because both pieces were snapped to
                                ' cell coordinates, never left at a rough drop position.
                                If triangle39_2.Left + 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        triangle39_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This checks the third side: a placed odd piece exactly 53 pixels above at the same Left,
        ' on its b side, accepting couleur 1 or 4. Its number goes to chiffre4b and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, this piece at Top 153 needs the piece above at Top
                                ' 100 and at the identical Left.
                                If triangle39_2.Top - 53 = ctrl3.Top And triangle39_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        triangle39_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check covers the even-numbered pieces (suffix 2, 4 or 6). If a placed one
        ' sits at exactly this Top and Left, the drop is undone before any form opens.
        ' triangle39_2 is excluded by name because, once snapped, it is itself disabled and at its
        ' own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                triangle39_2.Enabled = True
                                triangle39_2.Top = triangle39_1.Top
                                triangle39_2.Left = triangle39_1.Left
                                triangle39_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Row 1 pairs chiffre2d with chiffre1g, row 2 pairs chiffre3g with chiffre1d, and row 3
        ' pairs chiffre4b with chiffre1h. operation picks the sign: 1 adds in fixed order, 2 and 4
        ' put the larger value first, and 3 multiplies in random order.
        If trg1 = 1 Then
            ' The form is shown first, and its labels are filled afterwards on the visible
            ' instance.
            Dim calcul1 As New calculseul()
            calcul1.Show()
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first. With chiffre2d = 2 and
                ' chiffre1g = 3, the form shows 3 - 2. Equal values take the Else branch, which
                ' gives the same display.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. A draw of 1
                ' keeps the neighbour's value first; 2 swaps the operands. Randomize() reseeds
                ' from the system timer before the draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so values 9 and 3 show
                ' as 9 : 3 in either input order.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched, because chiffre3g holds
            ' a fresh value only in that case.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g = 4 against chiffre1d = 9 shows 9 - 4.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' This random order for row 2 is drawn independently of row 1, so the two rows
                    ' can come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the piece above matched and chiffre4b was set on this
            ' drop.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbour is blanked with "/" and its result box is
            ' disabled, so no input can be typed into it.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total box is also blanked and disabled, because there
            ' is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a prefix of nombrechiffre
            ' followed by " x". Prefix labels of unmatched rows are not set here.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second strategy is tried only when the first did not snap. The target cell is 30
        ' pixels left of a placed piece, within ±10 pixels, and that piece's g side must show
        ' couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle39_2.Top - ctrl.Top <= 10 And triangle39_2.Top - ctrl.Top >= -10 And triangle39_2.Left - (ctrl.Left - 30) <= 10 And triangle39_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_2.Top = ctrl.Top
                                        triangle39_2.Left = ctrl.Left - 30
                                        triangle39_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this strategy and is never
                                        ' reset in this handler.
                                        gauche = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now left of its anchor, this checks the d side of a placed piece
            ' exactly 30 pixels further left for couleur 2 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_2.Left - 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This repeats the 53-pixel-above check from the first strategy. It writes the same
            ' chiffre4b field but sets trh2 instead.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle39_2.Top - 53 = ctrl3.Top And triangle39_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated because this strategy may have moved the piece to a
            ' new cell.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                    triangle39_2.Enabled = True
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    triangle39_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2g with chiffre1d (9), row 2 pairs chiffre3d with chiffre1g (3),
            ' and row 3 pairs chiffre4b with chiffre1h (6). The sign and ordering rules are the
            ' same as for calcul1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order, as in the first form. The draw is independent of any
                    ' earlier one.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' Row 2 gets its own draw, so rows 1 and 2 may be ordered differently.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules match the first form but test the trd2 and trh2 flags.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third strategy runs only when neither side snap worked. The target cell is 53 pixels
        ' below a placed piece at the same Left, within ±10 pixels, and that piece's b side must
        ' show couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with an anchor at Top 100, Left 200, a drop at Top
                                ' 160, Left 195 gives 160 - 100 - 53 = 7 and 195 - 200 = -5. Both
                                ' are inside the window, so the piece snaps to Top 153, Left 200.
                                If triangle39_2.Top - ctrl.Top - 53 <= 10 And triangle39_2.Top - ctrl.Top - 53 >= -10 And triangle39_2.Left - ctrl.Left <= 10 And triangle39_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle39_2.Top = ctrl.Top + 53
                                        triangle39_2.Left = ctrl.Left
                                        triangle39_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a vertical snap, this checks the left neighbour: a placed piece exactly 30
            ' pixels left at the same Top, on its d side. Its number goes to chiffre3d and sets
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_2.Left - 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Here the third slot comes from the right-hand neighbour (30 pixels right, g side,
            ' couleur 3 or 4) instead of a piece above. Its number goes to chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle39_2.Left + 30 = ctrl3.Left And triangle39_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check again guards the cell the vertical snap just chose.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                    triangle39_2.Enabled = True
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    triangle39_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul()
                calcul3.Show()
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
        ' No strategy snapped, either because the drop was far from every placed piece or too
        ' close to socle1. The piece goes back to triangle39_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_2.Top = triangle39_1.Top
            triangle39_2.Left = triangle39_1.Left
        End If
        ' Only a successful snap is counted. Every rejection path exits earlier, so
        ' compteurtriangle rises by exactly one per accepted drop, and its value is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = (compteurtriangle)
        End If
    End Sub
#End Region
End Class
