' Handles the mouse release of the triangle20_4 piece on the jeua2 form. It tries to snap the
' piece beside or below a disabled odd-numbered piece in Panel1, checks that the touching sides
' agree, and builds an arithmetic exercise from the numbers on those sides. A drop that snaps
' disables the piece, and every search here treats disabled pieces as placed ones. Side checks go
' through couleur_triangle and chiffrage, which work through the shared fields couleur1/couleur
' and chiffre/chiffreg/chiffred/chiffreb, so each input field must be set before its call. A
' success opens a calculseul window and increments compteurtriangle; every failure path returns
' the piece to where triangle20_1 sits.
Partial Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tries three snap positions in order, stopping at the first that anchors: to the right of an
    ''' anchor, then to its left, then below it. Each later attempt runs only when trg1 (and then
    ''' trg2) stayed 0. Once an anchor matches, two more neighbours are checked at exact offsets. An
    ''' occupied even-numbered slot cancels the drop. The calculseul window then gets one row per
    ''' matched side. A side whose couleur does not fit ends the handler at once and sends the piece
    ''' back.
    ''' </summary>
    Private Sub triangle20_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_4.MouseUpEvent
        ' The right button swaps in triangle20_5 and brings it to the front. The handler leaves
        ' here, so the placement checks below do not run for triangle20_4.
        If e.button = 2 Then
            triangle20_4.Visible = False
            triangle20_5.Visible = True
            triangle20_5.BringToFront()
            Exit Sub
        End If

     
        ' _mouseDown is cleared only for the left button. Any other button apart from the right
        ' one still goes through the placement checks below, with _mouseDown left as it was.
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
        ' Fixed numbers for triangle20_4, used as the second operand of each exercise row.
        ' chiffre1g pairs with the piece on its left, chiffre1d with the piece on its right, and
        ' chiffre1h with the piece 53 pixels above it, whichever anchoring path is taken.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 7
        ' figure bas 
        For a = 1 To 61
            ' Only pieces whose index after the underscore is odd (1, 3, 5), with a prefix from 1
            ' to 61, can be anchors, so 183 names are tried. Each name scans every control in
            ' Panel1, and controls with any other name are skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A piece counts as an anchor only when it is disabled, because a
                        ' successful drop disables the piece it places. The drop must also lie
                        ' above socle1.Top minus triangle1_1.Height: with socle1.Top 400 and a
                        ' height of 50, Top must be below 350, otherwise nothing in this block can
                        ' match.
                        If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight-letter "triangle" prefix, so
                            ' "triangle12_3" yields "coul12_3d", which names the d side of that
                            ' anchor. The length of 12 simply takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled anchor, before the distance
                            ' test, and couleur is read right after it, so couleur1 has to be
                            ' assigned first.
                            couleur_triangle()
                            ' Inclusive ±10 pixel window around the slot 30 pixels right of the
                            ' anchor. For an anchor at Top 100, Left 200, a drop at Top 105, Left
                            ' 222 gives differences 5 and -8 and matches. A drop at Left 245 gives
                            ' 15 and does not.
                            If triangle20_4.Top - ctrl.Top <= 10 And triangle20_4.Top - ctrl.Top >= -10 And triangle20_4.Left - (ctrl.Left + 30) <= 10 And triangle20_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' chiffrage
                                If couleur = 3 Or couleur = 4 Then
                                    ' The anchor's d side is accepted when couleur is 3 or 4.
                                    ' chiffrage then reads chiffre, and its number is taken from
                                    ' chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' First operand of exercise row 1, paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' fin chiffrage
                                    ' triangle Ok 
                                    triangle20_4.Top = ctrl.Top
                                    ' The piece is moved onto the exact slot, so the
                                    ' exact-equality neighbour tests that follow can match. The
                                    ' loops do not stop here; the remaining names are still
                                    ' scanned.
                                    triangle20_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle20_4 as placed. For the same reason,
                                    ' the occupied-slot scan further down has to skip its own
                                    ' name.
                                    triangle20_4.Enabled = False
                                    ' trg1 = 1 stops the left and below anchoring blocks from
                                    ' running and enables the neighbour searches and the window
                                    ' for this path.
                                    trg1 = 1
                                Else

                                    ' When the colour on the anchor's side is wrong, the piece
                                    ' goes back to triangle20_1's position and the handler leaves
                                    ' at once. No calculseul window opens and compteurtriangle is
                                    ' unchanged.
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour of the snapped piece. A disabled odd piece exactly 30 pixels to the
        ' right touches the side whose number is chiffre1d, and that neighbour's g side is
        ' checked.
        If trg1 = 1 Then
            ' cherche signe1
            For c = 1 To 61
                For d = 1 To 5 Step 2
                   
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Same Mid naming, but for the neighbour's g side: "triangle21_1"
                                ' gives "coul21_1g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality with no tolerance, since triangle20_4 has just
                                ' been snapped. At Left 230, Top 100, the neighbour must be at
                                ' exactly Left 260, Top 100. If none is there, trd1 stays 0 and
                                ' row 2 is shown as "/".
                                If triangle20_4.Left + 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                    ' chiffrage
                                    If couleur = 2 Or couleur = 4 Then
                                        ' A g side is accepted for couleur 2 or 4, and chiffrage
                                        ' then leaves its number in chiffreg.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' First operand of row 2.
                                        chiffre3g = chiffreg
                                        ' fin chiffrage
                                        ' triangle Ok 
                                        trd1 = 1
                                        ' on poursuit 
                                    Else

                                        ' A mismatching neighbour cancels the whole drop even
                                        ' though the anchor matched. The piece goes back and is
                                        ' re-enabled, undoing the Enabled = False set when it
                                        ' snapped, so it can be moved again.
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        triangle20_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Upper neighbour: a disabled odd piece whose Top is 53 pixels smaller and whose Left is
        ' equal. Its b side pairs with chiffre1h for row 3.
        If trg1 = 1 Then
            ' cherche signe 2 

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For triangle20_4 at Top 153, Left 230, this needs a piece at
                                ' exactly Top 100, Left 230.
                                If triangle20_4.Top - 53 = ctrl3.Top And triangle20_4.Left = ctrl3.Left Then
                                    ' chiffrage
                                    If couleur = 1 Or couleur = 4 Then
                                        ' A b side is accepted for couleur 1 or 4, and chiffrage's
                                        ' number is read from chiffreb.
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' First operand of row 3. The left anchoring path writes
                                        ' the same field.
                                        chiffre4b = chiffreb
                                        ' fin chiffrage
                                        ' triangle Ok 
                                        trh1 = 1
                                        ' on poursuit 
                                    Else

                                        ' Same rollback as for the right-hand neighbour, including
                                        ' re-enabling the piece.
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        triangle20_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Occupied-slot check on even-indexed pieces (2, 4, 6). If another disabled even piece
        ' already sits at exactly the same Top and Left, the drop is cancelled. This check runs
        ' even when no anchor matched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle20_4 is itself an even
                            ' piece. After snapping, it is disabled at its own position and would
                            ' otherwise cancel its own placement.
                            If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then
                                ' The piece ends enabled at triangle20_1's position, ready to be
                                ' moved again.
                                triangle20_4.Enabled = True
                                triangle20_4.Top = triangle20_1.Top
                                triangle20_4.Left = triangle20_1.Left
                                triangle20_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Any rejection above has already left the handler. Reaching here with trg1 = 1 therefore
        ' means the anchor and every neighbour found had a fitting colour.
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful drop, and its text
            ' boxes are filled afterwards.
            Dim cs As New calculseul
            cs.Show()
            ' operation selects the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division shown as ":". Any other value leaves row 1's operands and sign unset.
            If operation = 1 Then
                cs.chiffre1.Text = chiffre2d
                cs.chiffre2.Text = chiffre1g
                cs.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction lists first the operand that compares greater. With chiffre2d 3 and
                ' chiffre1g 7, the row reads 7 - 3.
                If chiffre2d > chiffre1g Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication puts the operands in random order. Int(Rnd() * 2) + 1 is 1 or 2:
                ' a Rnd of 0.73 gives 1.46, Int gives 1, so mul is 2 and chiffre1g comes first.
                Randomize()
                mul = Int(Rnd() * 2) + 1

                If mul = 1 Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, giving 7 : 3 rather
                ' than 3 : 7.
                If chiffre2d > chiffre1g Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = ":"

            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It uses the neighbour's
            ' chiffre3g against chiffre1d, with the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    cs.chiffre3.Text = chiffre3g
                    cs.chiffre4.Text = chiffre1d
                    cs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction example: chiffre3g 5 against chiffre1d 1 gives 5 - 1.
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If
                    cs.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' A fresh draw for this row, so its operand order does not depend on row 1's
                    ' order.
                    Randomize()
                    mul = Int(Rnd() * 2) + 1

                    If mul = 1 Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g

                    End If
                    cs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If
                    cs.signe2.Text = ":"

                End If
            End If
            ' Row 3 appears only when the upper neighbour matched. It pairs that neighbour's
            ' chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    cs.chiffre5.Text = chiffre4b
                    cs.chiffre6.Text = chiffre1h
                    cs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b
                    End If
                    cs.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2) + 1

                    If mul = 1 Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b

                    End If
                    cs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b
                    End If
                    cs.signe3.Text = ":"

                End If
            End If
            ' A row without a matched neighbour shows "/" in both operands and its result box, and
            ' that resultat box is disabled.
            If trd1 = 0 Then

                cs.chiffre3.Text = "/"
                cs.chiffre4.Text = "/"
                cs.resultat2.Text = "/"
                cs.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                cs.chiffre5.Text = "/"
                cs.chiffre6.Text = "/"
                cs.resultat3.Text = "/"
                cs.resultat3.Enabled = False
            End If
            ' With neither neighbour, only row 1 is left, so the total box also gets "/" and is
            ' disabled. With at least one neighbour it keeps its state.
            If trd1 = 0 And trh1 = 0 Then
                cs.total.Text = "/"
                cs.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand gets a label made of nombrechiffre
            ' and " x", so nombrechiffre 10 gives "10 x". Labels of "/" rows are left untouched.
            If chiffremultiple = 1 Then
                cs.m1.Text = nombrechiffre & " " & "x"
                cs.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    cs.m3.Text = nombrechiffre & " " & "x"
                    cs.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    cs.m5.Text = nombrechiffre & " " & "x"
                    cs.m6.Text = nombrechiffre & " " & "x"
                End If

            End If

        End If
        ' FIN GAUCHE 

        If trg1 = 0 Then
            ' CHERCHE SIGNE 1 
            For a = 1 To 61
                ' Left anchoring, reached only when no right-side slot matched. The same 183 odd
                ' names are scanned, now looking for a slot 30 pixels left of the anchor.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g side is used here, because triangle20_4 would
                                ' touch it from the left. For example, "triangle5_3" gives
                                ' "coul5_3g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For an anchor at Top 100, Left 200, the slot is Left 170. A drop
                                ' at Top 96, Left 178 gives differences -4 and 8 and matches.
                                If triangle20_4.Top - ctrl.Top <= 10 And triangle20_4.Top - ctrl.Top >= -10 And triangle20_4.Left - (ctrl.Left - 30) <= 10 And triangle20_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' chiffrage
                                    If couleur = 2 Or couleur = 4 Then
                                        ' A g side is accepted for couleur 2 or 4. Its number goes
                                        ' to chiffre2g for row 1, paired with chiffre1d.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' fin chiffrage
                                        ' triangle Ok 
                                        triangle20_4.Top = ctrl.Top
                                        ' Exact snap to the anchor's Top and Left - 30, after
                                        ' which the piece is disabled as placed.
                                        triangle20_4.Left = ctrl.Left - 30
                                        triangle20_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                        ' on poursuit 
                                    Else
                                        ' Wrong anchor colour: the same rollback as the first
                                        ' block. Enabled is not touched because it has not been
                                        ' changed yet.
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour of the newly placed piece. It must match exactly at Left - 30,
            ' and its d side is checked against chiffre1g for row 2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' For example, "triangle19_5" gives "coul19_5d".
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With triangle20_4 at Left 170, the neighbour must be at
                                    ' exactly Left 140 with the same Top. Its d side is accepted
                                    ' for couleur 3 or 4.
                                    If triangle20_4.Left - 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                        ' chiffrage
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' First operand of row 2. The below anchoring path
                                            ' writes the same field.
                                            chiffre3d = chiffred
                                            ' fin chiffrage
                                            ' triangle Ok 
                                            trd2 = 1
                                            ' on poursuit 
                                        Else
                                            ' repositionement au point 1 
                                            triangle20_4.Top = triangle20_1.Top
                                            ' Rollback also re-enables the piece, since it was
                                            ' disabled when it snapped.
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Upper neighbour, found as in the right anchoring case: Top - 53, same Left, b side,
            ' with the result in chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' At Top 100, Left 170, the upper piece must be at exactly Top
                                    ' 47, Left 170.
                                    If triangle20_4.Top - 53 = ctrl3.Top And triangle20_4.Left = ctrl3.Left Then
                                        ' chiffrage
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            ' fin chiffrage
                                            ' triangle Ok 
                                            trh2 = 1
                                            ' on poursuit 
                                        Else

                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Same occupied-slot check as in the first block, now at the left-anchored position.
            ' It also runs when trg2 stayed 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then
                                    triangle20_4.Enabled = True
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    triangle20_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Rows for left anchoring: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Each row follows the
            ' operation rules of the first block.
            If trg2 = 1 Then
                Dim cs As New calculseul
                cs.Show()
                If operation = 1 Then
                    cs.chiffre1.Text = chiffre2g
                    cs.chiffre2.Text = chiffre1d
                    cs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction example: chiffre2g 4 against chiffre1d 1 gives 4 - 1.
                    If chiffre2g > chiffre1d Then
                        cs.chiffre1.Text = chiffre2g
                        cs.chiffre2.Text = chiffre1d
                    Else
                        cs.chiffre1.Text = chiffre1d
                        cs.chiffre2.Text = chiffre2g
                    End If
                    cs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, drawn separately for each row.
                    Randomize()
                    mul = Int(Rnd() * 2) + 1

                    If mul = 1 Then
                        cs.chiffre1.Text = chiffre2g
                        cs.chiffre2.Text = chiffre1d
                    Else
                        cs.chiffre1.Text = chiffre1d
                        cs.chiffre2.Text = chiffre2g
                    End If
                    cs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cs.chiffre1.Text = chiffre2g
                        cs.chiffre2.Text = chiffre1d
                    Else
                        cs.chiffre1.Text = chiffre1d
                        cs.chiffre2.Text = chiffre2g
                    End If
                    cs.signe1.Text = ":"

                End If
                ' Row 2 is filled only when the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cs.chiffre3.Text = chiffre3d
                        cs.chiffre4.Text = chiffre1g
                        cs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If
                        cs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2) + 1

                        If mul = 1 Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If
                        cs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If
                        cs.signe2.Text = ":"

                    End If
                End If
                ' Row 3 is filled only when the upper neighbour matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                        cs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cs.chiffre5.Text = chiffre4b
                            cs.chiffre6.Text = chiffre1h
                        Else
                            cs.chiffre5.Text = chiffre1h
                            cs.chiffre6.Text = chiffre4b
                        End If
                        cs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2) + 1

                        If mul = 1 Then
                            cs.chiffre5.Text = chiffre4b
                            cs.chiffre6.Text = chiffre1h
                        Else
                            cs.chiffre5.Text = chiffre1h
                            cs.chiffre6.Text = chiffre4b
                        End If
                        cs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            cs.chiffre5.Text = chiffre4b
                            cs.chiffre6.Text = chiffre1h
                        Else
                            cs.chiffre5.Text = chiffre1h
                            cs.chiffre6.Text = chiffre4b
                        End If
                        cs.signe3.Text = ":"

                    End If
                End If
                ' Rows without a matched neighbour are blanked with "/" and their result boxes
                ' disabled, as in the first block.
                If trd2 = 0 Then
                    cs.chiffre3.Text = "/"
                    cs.chiffre4.Text = "/"
                    cs.resultat2.Text = "/"
                    cs.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cs.chiffre5.Text = "/"
                    cs.chiffre6.Text = "/"
                    cs.resultat3.Text = "/"
                    cs.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cs.total.Text = "/"
                    cs.total.Enabled = False
                End If

                ' Labels follow the same rule as the first block: only rows that were filled get
                ' the nombrechiffre prefix.
                If chiffremultiple = 1 Then
                    cs.m1.Text = nombrechiffre & " " & "x"
                    cs.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        cs.m3.Text = nombrechiffre & " " & "x"
                        cs.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        cs.m5.Text = nombrechiffre & " " & "x"
                        cs.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
            ' FIN GAUCHE

        End If
        ' BAS 
        If trg1 = 0 And trg2 = 0 Then
            ' cherche signe 1
            For a = 1 To 61
                ' Below anchoring, reached only when neither side anchoring worked. The drop is
                ' compared with the slot 53 pixels under each disabled odd piece.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height limit as the other anchor searches, so a drop at or
                            ' below that line is never anchored.
                            If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b side is looked up: "triangle8_1" gives
                                ' "coul8_1b".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For an anchor at Top 100, Left 200, the slot is Top 153, Left
                                ' 200. A drop at Top 160, Left 195 gives 160 - 100 - 53 = 7 and
                                ' -5, both within ±10.
                                If triangle20_4.Top - ctrl.Top - 53 <= 10 And triangle20_4.Top - ctrl.Top - 53 >= -10 And triangle20_4.Left - ctrl.Left <= 10 And triangle20_4.Left - ctrl.Left >= -10 Then
                                    ' chiffrage
                                    If couleur = 1 Or couleur = 4 Then
                                        ' A b side is accepted for couleur 1 or 4. chiffre2b
                                        ' becomes row 1's first operand, paired with chiffre1h.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' fin chiffrage
                                        ' triangle Ok 
                                        triangle20_4.Top = ctrl.Top + 53
                                        ' Top has already been set to the anchor's Top + 53, and
                                        ' Left copies the anchor exactly.
                                        triangle20_4.Left = ctrl.Left
                                        triangle20_4.Enabled = False
                                        ' trg3 = 1 enables the two neighbour searches and the
                                        ' window below.
                                        trg3 = 1
                                        ' on poursuit 
                                    Else
                                        ' repositionement au point 1 
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        ' Returns before the occupied-slot check and the counter
                                        ' update. The piece's Enabled state was not changed on
                                        ' this path.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour at exactly Left - 30 and the same Top. Its d side pairs with
            ' chiffre1g for row 2.
            If trg3 = 1 Then
                ' cherche signe  2 
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With triangle20_4 at Left 200, the neighbour must be at
                                    ' exactly Left 170.
                                    If triangle20_4.Left - 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                        ' chiffrage
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            ' fin chiffrage
                                            ' triangle Ok 
                                            trd3 = 1
                                            ' on poursuit 
                                        Else
                                            ' repositionement au point 1 
                                            triangle20_4.Top = triangle20_1.Top
                                            ' Rollback re-enables the piece, which was disabled at
                                            ' the snap.
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Right neighbour at exactly Left + 30. On this path, its g side feeds row 3 through
            ' chiffre4g, paired with chiffre1d.
            If trg3 = 1 Then
                ' cherche signe 3
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' For triangle20_4 at Top 153, Left 200, the neighbour must
                                    ' sit at Top 153, Left 230.
                                    If triangle20_4.Left + 30 = ctrl3.Left And triangle20_4.Top = ctrl3.Top Then
                                        ' chiffrage
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' Row 3's first operand. It is only written on this
                                            ' path.
                                            chiffre4g = chiffreg
                                            ' fin chiffrage
                                            ' triangle Ok 
                                            trh3 = 1
                                            ' on poursuit 
                                        Else
                                            ' repositionement au point 1 
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupied-slot check for the below-anchored position, skipping triangle20_4's own
            ' name as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then
                                    triangle20_4.Enabled = True
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    triangle20_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' chiffrage
            If trg3 = 1 Then
                ' Rows for below anchoring: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
                ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
                Dim cs As New calculseul
                cs.Show()
                If operation = 1 Then
                    cs.chiffre1.Text = chiffre2b
                    cs.chiffre2.Text = chiffre1h
                    cs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction example: chiffre2b 2 against chiffre1h 7 gives 7 - 2.
                    If chiffre2b > chiffre1h Then
                        cs.chiffre1.Text = chiffre2b
                        cs.chiffre2.Text = chiffre1h
                    Else
                        cs.chiffre1.Text = chiffre1h
                        cs.chiffre2.Text = chiffre2b
                    End If
                    cs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2) + 1

                    If mul = 1 Then
                        cs.chiffre1.Text = chiffre2b
                        cs.chiffre2.Text = chiffre1h
                    Else
                        cs.chiffre1.Text = chiffre1h
                        cs.chiffre2.Text = chiffre2b
                    End If
                    cs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cs.chiffre1.Text = chiffre2b
                        cs.chiffre2.Text = chiffre1h
                    Else
                        cs.chiffre1.Text = chiffre1h
                        cs.chiffre2.Text = chiffre2b
                    End If
                    cs.signe1.Text = ":"

                End If
                ' Row 2 is filled only when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cs.chiffre3.Text = chiffre3d
                        cs.chiffre4.Text = chiffre1g
                        cs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If
                        cs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2) + 1

                        If mul = 1 Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If
                        cs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If
                        cs.signe2.Text = ":"

                    End If
                End If
                ' Row 3 is filled only when the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        cs.chiffre5.Text = chiffre4g
                        cs.chiffre6.Text = chiffre1d
                        cs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cs.chiffre5.Text = chiffre4g
                            cs.chiffre6.Text = chiffre1d
                        Else
                            cs.chiffre5.Text = chiffre1d
                            cs.chiffre6.Text = chiffre4g
                        End If
                        cs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2) + 1

                        If mul = 1 Then
                            cs.chiffre5.Text = chiffre4g
                            cs.chiffre6.Text = chiffre1d
                        Else
                            cs.chiffre5.Text = chiffre1d
                            cs.chiffre6.Text = chiffre4g
                        End If
                        cs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            cs.chiffre5.Text = chiffre4g
                            cs.chiffre6.Text = chiffre1d
                        Else
                            cs.chiffre5.Text = chiffre1d
                            cs.chiffre6.Text = chiffre4g
                        End If
                        cs.signe3.Text = ":"

                    End If
                End If

                ' Missing neighbour rows are blanked with "/" and their result boxes disabled.
                If trd3 = 0 Then
                    cs.chiffre3.Text = "/"
                    cs.chiffre4.Text = "/"
                    cs.resultat2.Text = "/"
                    cs.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cs.chiffre5.Text = "/"
                    cs.chiffre6.Text = "/"
                    cs.resultat3.Text = "/"
                    cs.resultat3.Enabled = False
                End If
                ' The total box is disabled only when neither neighbour matched.
                If trd3 = 0 And trh3 = 0 Then
                    cs.total.Text = "/"
                    cs.total.Enabled = False
                End If

                ' Same label rule as the other two paths.
                If chiffremultiple = 1 Then
                    cs.m1.Text = nombrechiffre & " " & "x"
                    cs.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        cs.m3.Text = nombrechiffre & " " & "x"
                        cs.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        cs.m5.Text = nombrechiffre & " " & "x"
                        cs.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If

        End If
        ' No anchor matched at any of the three positions, so the piece returns to triangle20_1's
        ' spot. It stays enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_4.Top = triangle20_1.Top
            triangle20_4.Left = triangle20_1.Left

        End If
        ' The counter goes up once per successful drop. Every rejection path has already exited,
        ' so a cancelled drop never reaches here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            ' The running count is shown in the compteur control.
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
