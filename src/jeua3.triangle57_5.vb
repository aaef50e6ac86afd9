' Handles releasing the mouse over the draggable piece triangle57_5 on Panel1: a right-click swaps
' it for triangle57_6, and any other release tries to snap it against pieces already placed.
' Placement is tried in up to three alternative branches: an anchor on the piece's left, an anchor
' on its right, or an anchor below it. Each branch snaps the piece within a 10-pixel tolerance,
' then checks the edge codes of further neighbours at exact offsets. A mismatching code or an
' overlap rejects the move and sends the piece back to triangle57_2's position. Neighbour codes
' pass through shared form fields: couleur1 and chiffre are set before couleur_triangle and
' chiffrage run, and couleur, chiffred, chiffreg and chiffreh are read back afterwards. On success
' a calculseul window shows one arithmetic exercise per matched edge, built from the operation
' mode, and the placed-piece counter goes up.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse release over triangle57_5, so this handler alone decides the piece's fate
    ''' after a drag. Every early Exit Sub skips both the calculation window and the counter update
    ''' at the end.
    ''' </summary>
    Private Sub triangle57_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_5.MouseUpEvent

        ' A right-button release (button 2) only swaps which of the two sibling controls is
        ' visible, then stops; no placement check runs and _mouseDown is left unchanged.
        If e.button = 2 Then
            triangle57_5.Visible = False
            triangle57_6.Visible = True
            triangle57_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag; a release with any button other than 2 still
        ' falls through to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are reset on every release. Branch two runs only when trg1 stays 0, and
        ' branch three only when trg1 and trg2 both stay 0, so stale values would select the wrong
        ' branch.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own edge values, fixed for triangle57_5. In the exercises below, 6 is paired
        ' with a neighbour's d-side value, 3 with a neighbour's g-side value and 1 with a
        ' neighbour's h-side value.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 1

        ' Branch one scans every name from triangle1_2 to triangle61_6 with an even suffix (2, 4,
        ' 6), and walks Panel1's controls to find each one, e.g. "triangle12_4". The piece should
        ' sit 30 pixels to the right of a match.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled, already placed pieces count as anchors, and only those
                        ' whose Top is above socle1.Top minus one piece height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-character "triangle" prefix, so
                            ' "triangle12_4" gives "coul12_4d", the key for that piece's d-side
                            ' code.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is the input and couleur is read back as the result, so
                            ' these two shared fields must be set and used in this order.
                            couleur_triangle()
                            ' Snap test with a 10-pixel tolerance on each axis around the point
                            ' (ctrl.Left + 30, ctrl.Top). Example: an anchor at Left 200, Top 100
                            ' and a drop at Left 235, Top 95 give 235 - 230 = 5 and 95 - 100 = -5.
                            ' Both are within ±10, so the piece snaps to Left 230, Top 100.
                            If triangle57_5.Top - ctrl.Top <= 10 And triangle57_5.Top - ctrl.Top >= -10 And (triangle57_5.Left - (ctrl.Left + 30) <= 10 And triangle57_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only the d-side codes 3 or 4 accept this joint. Any other code
                                ' sends the piece back to triangle57_2's position and abandons the
                                ' drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, so chiffrage works on
                                    ' the edge whose code was just checked; its d-side result is
                                    ' read from chiffred right after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle57_5.Top = ctrl.Top
                                    triangle57_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the state
                                    ' the other scans test with Enabled = False.
                                    triangle57_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second edge of branch one: a placed piece exactly 30 pixels to the right at the same
        ' Top. Exact equality works here because the piece's position was just copied from another
        ' piece's coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g-side key is used because that edge faces the
                                ' piece's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle57_5.Left + 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                    ' Codes 2 or 4 accept. Otherwise the piece is also re-enabled
                                    ' before returning to triangle57_2's position, because the
                                    ' first snap had already disabled it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        triangle57_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third edge of branch one: a placed piece exactly 53 pixels below at the same Left,
        ' checked on its h-side key.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle57_5.Top + 53 = ctrl3.Top And triangle57_5.Left = ctrl3.Left Then
                                    ' A code outside 1 to 4 rejects the whole drop, even though
                                    ' the first joint was accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the same shared field that branch two also
                                        ' writes for its bottom edge.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        triangle57_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: a placed piece with an odd suffix (_1, _3, _5) at exactly the snapped
        ' position blocks the drop. triangle57_5 is excluded by name because it is also disabled
        ' at this point and falls in this name range.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then
                                ' The piece goes back to triangle57_2's position and is usable
                                ' again.
                                triangle57_5.Enabled = True
                                triangle57_5.Top = triangle57_2.Top
                                triangle57_5.Left = triangle57_2.Left
                                triangle57_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Branch one succeeded, so the exercise window is built. Each matched edge fills one
        ' operand pair, and each unmatched edge is shown as "/".
        If trg1 = 1 Then

            ' A new calculseul instance is created and shown for each successful drop; this
            ' handler keeps no reference to it afterwards.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Each exercise pairs the neighbour's value with the piece's own value.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the displayed difference is not
                ' negative. Example: chiffre2d = 2 and chiffre1g = 6 display as 6 - 2.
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
                ' * Rnd() + 1) is 1 or 2 and picks the operand order at random; for example, Rnd
                ' 0.7 gives Int(2.4) = 2.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second pair puts the right-hand neighbour's g value against the piece's own 3,
            ' in chiffre3/chiffre4 and signe2.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third pair puts the lower neighbour's h value against the piece's own 1, in
            ' chiffre5/chiffre6 and signe3.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' An unmatched edge blanks its operands and result with "/" and disables the result
            ' box, so nothing can be entered there.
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
            ' The total box is disabled only when both extra edges are missing, which leaves a
            ' single exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' In chiffremultiple mode, each operand label shown gets the nombrechiffre prefix; for
            ' example, nombrechiffre 10 gives "10 x". Labels for missing pairs are not written.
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

        ' Branch two runs only when branch one found no anchor. Here the piece should sit 30
        ' pixels left of a placed piece, so the anchor lies to its right.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g-side key is used, since the anchor's left edge
                                ' faces the piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 tolerance, but around (ctrl.Left - 30, ctrl.Top).
                                ' Example: an anchor at Left 300, Top 120 and a drop at Left 262,
                                ' Top 126 give 262 - 270 = -8 and 126 - 120 = 6, so the piece
                                ' snaps to Left 270, Top 120.
                                If triangle57_5.Top - ctrl.Top <= 10 And triangle57_5.Top - ctrl.Top >= -10 And triangle57_5.Left - (ctrl.Left - 30) <= 10 And triangle57_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_5.Top = ctrl.Top
                                        triangle57_5.Left = ctrl.Left - 30
                                        triangle57_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, after a snap to the
                                        ' left of an anchor.
                                        gauche = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second edge of branch two: a placed piece exactly 30 pixels to the left, checked on
            ' its d side with codes 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_5.Left - 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Bottom edge of branch two, with the same 53-pixel offset and codes 1 to 4 as in
            ' branch one.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle57_5.Top + 53 = ctrl3.Top And triangle57_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as in branch one, applied to the position chosen by branch
            ' two.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then
                                    triangle57_5.Enabled = True
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    triangle57_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise window for branch two, the mirror of branch one: chiffre2g pairs with the
            ' piece's own 3, and chiffre3d with its own 6.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 5 and chiffre1d = 3 with operation 2 display 5 - 3;
                    ' with chiffre2g = 1 they display 3 - 1.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Same "/" blanking and total handling as in branch one, driven by trd2 and trh2.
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

        ' Branch three runs only when neither horizontal snap happened. The piece is then placed
        ' directly above a placed piece, 53 pixels higher.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h-side key is used for this vertical joint.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The tolerance test uses Top - ctrl.Top + 53, the distance to the
                                ' point 53 pixels above the anchor. Example: an anchor at Top 300,
                                ' Left 150 and a drop at Top 250, Left 155 give 250 - 300 + 53 = 3
                                ' and 5, so the piece snaps to Top 247, Left 150.
                                If triangle57_5.Top - ctrl.Top + 53 <= 10 And triangle57_5.Top - ctrl.Top + 53 >= -10 And triangle57_5.Left - ctrl.Left <= 10 And triangle57_5.Left - ctrl.Left >= -10 Then
                                    ' Any of the codes 1 to 4 accepts the vertical joint.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle57_5.Top = ctrl.Top - 53
                                        triangle57_5.Left = ctrl.Left
                                        triangle57_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side check for branch three: a placed piece exactly 30 pixels to the left, checked
            ' on its d side with codes 3 or 4; a match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_5.Left - 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Side check to the right, on the neighbour's g side with codes 2 or 4; a match also
            ' sets trd3 and stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_5.Left + 30 = ctrl3.Left And triangle57_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard again, for the position chosen by branch three.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then
                                    triangle57_5.Enabled = True
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    triangle57_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise window for branch three: the first pair is the anchor's h value chiffre2h
            ' against the piece's own 1.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 4, chiffre1b = 1 and operation 4 display 4 : 1.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' When trd3 is set, the second pair reads chiffre3d against the piece's own 6.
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
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Missing pairs are blanked with "/" as in the other branches.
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

                ' Multiplier labels are added as in branch one.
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

        ' A snap in any branch counts as one placed piece, and compteur shows the running total as
        ' text. Rejected drops have already left through Exit Sub, so they never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found in any branch, so the piece returns to triangle57_2's position. It
        ' is still enabled, because no snap path disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_5.Top = triangle57_2.Top
            triangle57_5.Left = triangle57_2.Left
        End If
    End Sub
End Class
