' Reacts to the mouse being released over the draggable tile triangle38_2 on Panel1. A
' right-button release swaps it for triangle38_3. Any other release tries to snap it next to a
' tile already placed on the board, which the code recognises by Enabled = False. Three placement
' modes are tried in a fixed order (about 30 px to the right of a placed tile, about 30 px to its
' left, about 53 px below it), and an accepted snap then looks for placed neighbours on its other
' two sides. Each neighbour is checked through couleur_triangle and its digit is read back through
' chiffrage. A colour mismatch, or landing exactly on another placed even-suffix tile, moves the
' tile back to triangle38_1's position and ends the handler. On success, a new calculseul form is
' shown with one arithmetic row per touching side, built from the shared operation,
' chiffremultiple and nombrechiffre values, and compteurtriangle is incremented.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The flags, digits, keys, loop variables and mul used here are not declared in this method,
    ''' so they keep their values between releases and are shared with couleur_triangle and
    ''' chiffrage; the resets below are what keep one release from seeing the previous one's
    ''' results.
    ''' </summary>
    Private Sub triangle38_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_2.MouseUpEvent
        ' Button 2 is the right button in this control's event convention. The tile is swapped for
        ' triangle38_3, which is brought to the front. The handler leaves here, so placement below
        ' is not evaluated for triangle38_2 after a right-click.
        If e.button = 2 Then
            triangle38_2.Visible = False
            triangle38_3.Visible = True
            triangle38_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, but everything after this runs for any button
        ' other than 2, so a middle release also attempts a placement.
        If e.button = 1 Then _mouseDown = False


        ' trg1, trg2 and trg3 record which placement mode snapped the tile; the matching trd and
        ' trh flags record whether a second and a third neighbour matched for that mode. Together
        ' they decide which calculseul rows are filled and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The three digits this tile carries are constants. Each neighbour digit read below is
        ' paired with one of them in the form; for example a neighbour value copied into chiffre2d
        ' is shown against chiffre1g = 8.
        chiffre1g = 8
        chiffre1d = 4
        chiffre1h = 9


        ' First placement mode. It scans the names triangle1_1 through triangle61_5 using odd
        ' suffixes only (1, 3, 5), which gives 183 names, each costing a full pass over
        ' Panel1.Controls. For every placed tile it looks for a release point about 30 px to that
        ' tile's right.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is only considered when triangle38_2 was released higher than
                        ' socle1.Top minus one tile height (triangle1_1.Height); lower releases
                        ' fall through to the other checks without snapping here.
                        If ctrl.Enabled = False And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 yields the key coul12_3d. The trailing letter selects
                            ' which side of the neighbour is looked up; the same key is reused for
                            ' the digit below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur_triangle has to
                            ' leave in couleur the colour code that belongs to the key just placed
                            ' in couleur1.
                            couleur_triangle()
                            ' Tolerance is ±10 px on both axes around (ctrl.Left + 30, ctrl.Top).
                            ' Example: ctrl at Left 100, Top 200 and a release at Left 135, Top
                            ' 195 give 135 - 130 = 5 and -5. Both are within range, so the tile
                            ' snaps to Left 130, Top 200.
                            If triangle38_2.Top - ctrl.Top <= 10 And triangle38_2.Top - ctrl.Top >= -10 And triangle38_2.Left - (ctrl.Left + 30) <= 10 And triangle38_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A key ending in d matches only codes 2 and 4. Throughout this
                                ' handler code 4 is accepted on every side, while 1, 2 and 3 each
                                ' fit only the b, d and g keys respectively.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The value read from chiffred after chiffrage runs with this
                                    ' key is copied into chiffre2d at once, because later calls
                                    ' reuse the shared chiffre and result variables.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle38_2.Top = ctrl.Top
                                    triangle38_2.Left = ctrl.Left + 30
                                    ' Disabling fixes the tile in place and gives it the same
                                    ' Enabled = False state this handler uses to recognise placed
                                    ' tiles. The later neighbour checks rely on trg1 = 1 and on
                                    ' these snapped coordinates.
                                    triangle38_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A tile in range but with the wrong colour sends triangle38_2
                                    ' back to triangle38_1's position and ends the handler, so no
                                    ' form appears and the counter does not change.
                                    triangle38_2.Top = triangle38_1.Top
                                    triangle38_2.Left = triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After the snap, look for a second placed tile on the opposite side. Exact equality is
        ' used because triangle38_2 now sits on coordinates taken directly from the first
        ' neighbour.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key of the tile to the right is compared here; its digit
                                ' (chiffre3g) is later paired with this tile's chiffre1d in row 2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with triangle38_2 snapped to Left 130, Top 200, only a
                                ' placed tile at exactly Left 160, Top 200 counts; one at Left 161
                                ' is ignored without any error.
                                If triangle38_2.Left + 30 = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a second side undoes the whole placement.
                                        ' It restores the start position and re-enables the tile
                                        ' so it can be dragged again; no form is shown.
                                        triangle38_2.Top = triangle38_1.Top
                                        triangle38_2.Left = triangle38_1.Left
                                        triangle38_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third side for this mode: a placed tile exactly 53 px higher (Top - 53) at the same
        ' Left, compared through its b key with codes 1 or 4. Its digit (chiffre4b) is paired with
        ' chiffre1h in row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with triangle38_2 at Top 200, Left 130, the tile above
                                ' must be at exactly Top 147, Left 130.
                                If triangle38_2.Top - 53 = ctrl3.Top And triangle38_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle38_2.Top = triangle38_1.Top
                                        triangle38_2.Left = triangle38_1.Left
                                        triangle38_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard over the even-suffix names (2, 4, 6). If any other placed tile sits on
        ' exactly the same Top and Left, the release is refused. It runs even when no snap
        ' happened. The name test is needed because triangle38_2 itself has an even suffix and may
        ' now be disabled.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
                                triangle38_2.Enabled = True
                                triangle38_2.Top = triangle38_1.Top
                                triangle38_2.Left = triangle38_1.Left
                                triangle38_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a successful first-mode placement opens the exercise form. Form.Show does not wait,
        ' so the fields filled after it still update the visible form.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the exercise: 1 is addition in fixed order, 2 subtraction and 4
            ' division with the operand that compares greater shown first, and 3 multiplication in
            ' random order. Any other value leaves the row's operands and sign as the form sets
            ' them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 3 and chiffre1g = 8 show 8 - 3 rather than 3 - 8; on equal
                ' values the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer. Rnd is in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2 with equal odds; for example Rnd = 0.7 gives
                ' Int(2.4) = 2, which puts chiffre1g first.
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
                ' Division uses the same greater-first order as subtraction, so the first operand
                ' shown is never the one that compares smaller.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the tile on the second side matched. It pairs chiffre3g
            ' with chiffre1d under the same per-operation ordering as row 1.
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
            ' Row 3 is filled only when the tile above matched, pairing chiffre4b with chiffre1h
            ' in the same way.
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
            ' Rows with no neighbour are shown as "/" and their answer box is disabled, so the
            ' user can only answer rows that correspond to real contacts.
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
            ' When only row 1 exists, the total box is blanked and disabled too, because there is
            ' nothing to sum.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, every operand that is shown gets a nombrechiffre prefix
            ' (for example 3 gives "3 x"). Rows 2 and 3 get it only when their neighbour matched,
            ' so "/" rows stay bare.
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
        ' Second placement mode, run only when the first did not snap. It looks for a release
        ' point about 30 px to the left of a placed tile, matched through that tile's g key with
        ' codes 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and a release at Left 62, Top
                                ' 208 give 62 - 70 = -8 and 8. Both are within ±10, so the tile
                                ' snaps to Left 70, Top 200.
                                If triangle38_2.Top - ctrl.Top <= 10 And triangle38_2.Top - ctrl.Top >= -10 And triangle38_2.Left - (ctrl.Left - 30) <= 10 And triangle38_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Here the neighbour's g digit becomes chiffre2g and is
                                        ' paired with this tile's chiffre1d in row 1, the mirror
                                        ' of the first mode.
                                        chiffre2g = chiffreg
                                        triangle38_2.Top = ctrl.Top
                                        triangle38_2.Left = ctrl.Left - 30
                                        triangle38_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle38_2.Top = triangle38_1.Top
                                        triangle38_2.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first neighbour now lies to the right, so the second side is a tile exactly 30
            ' px to the left. It is compared through its d key with codes 2 or 4, and its digit is
            ' paired with chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle38_2.Left - 30 = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Same undo as in the first mode: restore the start
                                            ' position, re-enable the tile and leave without
                                            ' showing a form.
                                            triangle38_2.Top = triangle38_1.Top
                                            triangle38_2.Left = triangle38_1.Left
                                            triangle38_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Tile exactly 53 px above through its b key, as in the first mode, giving row 3 from
            ' chiffre4b and chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle38_2.Top - 53 = ctrl3.Top And triangle38_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle38_2.Top = triangle38_1.Top
                                            triangle38_2.Left = triangle38_1.Left
                                            triangle38_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated because this mode may have moved the tile after the
            ' first guard ran.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
                                    triangle38_2.Enabled = True
                                    triangle38_2.Top = triangle38_1.Top
                                    triangle38_2.Left = triangle38_1.Left
                                    triangle38_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows are built exactly as in the first mode, but row 1 pairs chiffre2g with
            ' chiffre1d and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 and chiffre1d = 4 with operation 2 show 9 - 4; with
                    ' operation 4 they show 9 : 4.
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
                        ' Row 2 ordering for this mode compares chiffre3d with chiffre1g; the
                        ' greater-first rule is the same as in row 1.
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Row 3 is built from the same pair as the first mode's row 3, because the
                        ' tile above is found the same way in both modes.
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
        ' Third placement mode, run only when neither side snap worked. It places the tile about
        ' 53 px below a placed tile, matched through that tile's b key with codes 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Top 100, Left 50 and a release at Top 158, Left
                                ' 45 give 158 - 100 - 53 = 5 and -5. The tile snaps to Top 153,
                                ' Left 50.
                                If triangle38_2.Top - ctrl.Top - 53 <= 10 And triangle38_2.Top - ctrl.Top - 53 >= -10 And (triangle38_2.Left - ctrl.Left <= 10 And triangle38_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The digit of the tile above becomes chiffre2b and is
                                        ' paired with chiffre1h in row 1 of this mode's form.
                                        chiffre2b = chiffreb
                                        triangle38_2.Top = ctrl.Top + 53
                                        triangle38_2.Left = ctrl.Left
                                        triangle38_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle38_2.Top = triangle38_1.Top
                                        triangle38_2.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second side for this mode: a tile exactly 30 px to the left, through its d key with
            ' codes 2 or 4, paired with chiffre1g in row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle38_2.Left - 30 = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_2.Top = triangle38_1.Top
                                            triangle38_2.Left = triangle38_1.Left
                                            triangle38_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third side in this mode is the tile exactly 30 px to the right, through its g
            ' key with codes 3 or 4, not a tile above. So trh3 and row 3 carry chiffre4g paired
            ' with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle38_2.Left + 30 = ctrl3.Left And triangle38_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle38_2.Top = triangle38_1.Top
                                            triangle38_2.Left = triangle38_1.Left
                                            triangle38_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the position chosen by this mode. It runs even when trg3 stayed 0,
            ' in which case it tests the raw release position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
                                    triangle38_2.Enabled = True
                                    triangle38_2.Top = triangle38_1.Top
                                    triangle38_2.Left = triangle38_1.Left
                                    triangle38_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2b with chiffre1h, row 2 chiffre3d with chiffre1g, and row 3
            ' chiffre4g with chiffre1d. They follow the same operation rules, "/" blanking and
            ' multiplier labels as the other modes.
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example: chiffre4g = 2 and chiffre1d = 4 with operation 2 take the Else
                        ' branch and show 4 - 2.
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
        ' Reached only when no early exit happened and no mode snapped. The tile goes back to
        ' triangle38_1's position and remains enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_2.Top = triangle38_1.Top
            triangle38_2.Left = triangle38_1.Left
        End If
        ' Each later mode runs only if the earlier ones failed, so at most one trg flag is 1. The
        ' counter therefore grows by exactly one per accepted placement, and compteur displays the
        ' new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
