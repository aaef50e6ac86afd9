' Handles the release of the triangular piece triangle58_3 on Panel1 and checks it against pieces
' already placed there. The handler tries three placements in turn: against the right side of a
' placed piece, against its left side, then on top of it. The first attempt that finds a target
' within 10 pixels snaps the piece into place and disables it. It then looks for further
' neighbours that touch the piece's other edges and collects each neighbour's edge value through
' couleur_triangle and chiffrage, which share the fields couleur1, couleur, chiffre, chiffreg,
' chiffred and chiffreh. A colour that does not fit, or an exact overlap with an odd-numbered
' piece, sends the piece back to the position of triangle58_2. A successful placement opens a
' calculseul view with one to three pairs of numbers and the sign chosen by operation, and raises
' the placement counter.
Partial Public Class seul
    Inherits Form

    Private Sub triangle58_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_3.MouseUpEvent

        ' The right button swaps this piece for triangle58_4, which is brought in front. The drop
        ' checks below do not run.
        If e.button = 2 Then
            triangle58_3.Visible = False
            triangle58_4.Visible = True
            triangle58_4.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag by clearing _mouseDown. Any button value other than 2 goes
        ' through every drop check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record which edges found a neighbour on this release. trg marks the
        ' snap itself, trd a side neighbour and trh the piece below. Suffix 1, 2 or 3 names the
        ' attempt: right of a piece, left of a piece, or on top of a piece. They must start at 0
        ' on every release because the later attempts run only while the earlier flags are still
        ' 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values: 1 on the left and right edges and 8 on the
        ' bottom. Each is paired in the calculation view with the value read from the neighbour
        ' touching that edge.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 8

        ' First attempt: find a placed piece whose right side this piece can sit against. Names
        ' are built as triangle{a}_{b} with a from 1 to 61 and b in 2, 4, 6. Each of these 183
        ' names is compared against every control in Panel1, so only even-suffix pieces can be
        ' snap targets.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. Its Top must also be less
                        ' than socle1.Top minus one piece height (triangle1_1.Height), so controls
                        ' lower than that are not snap targets.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives coul12_4d. The trailing letter (g, d
                            ' or h) picks which edge of that piece is asked for.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle gets its input from couleur1, and couleur is read
                            ' right after the call, so couleur1 must be set before each call.
                            couleur_triangle()
                            ' The target spot is the control's position moved 30 pixels right, and
                            ' the drop is accepted within 10 pixels either way on both axes.
                            ' Example: a control at Left 100, Top 200 gives target Left 130. A
                            ' drop at Left 135, Top 195 differs by 5 and -5, so the piece snaps to
                            ' Left 130, Top 200.
                            If triangle58_3.Top - ctrl.Top <= 10 And triangle58_3.Top - ctrl.Top >= -10 And triangle58_3.Left - (ctrl.Left + 30) <= 10 And triangle58_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right-edge colour of 2 or 4 fits. Any other colour sends the
                                ' piece back to triangle58_2's position and leaves the handler
                                ' without counting a placement. The scan keeps going after a
                                ' match, so a later target that is also in range can move the
                                ' piece again.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes the name in chiffre, and the right-edge
                                    ' value is then read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly on the target, which lets the
                                    ' neighbour checks below compare positions with plain
                                    ' equality.
                                    triangle58_3.Top = ctrl.Top
                                    triangle58_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test the scans apply to other pieces.
                                    triangle58_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, look for a placed piece exactly 30 pixels to its right at the
        ' same Top. Positions are compared exactly here with no 10-pixel tolerance, so only pieces
        ' aligned on the same grid are found. That piece's left-edge value (suffix g) is accepted
        ' for any colour from 1 to 4 and becomes chiffre3g.
        If trg1 = 1 Then 'chiffre3g
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only placed (disabled) pieces count as neighbours here, and no
                            ' height limit against socle1 applies, unlike the snap scan.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: this piece at Left 130, Top 200 matches a placed piece
                                ' at Left 160, Top 200.
                                If triangle58_3.Left + 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour in position with a colour outside 1 to 4
                                        ' undoes the snap. The piece moves back and is re-enabled
                                        ' so it can be dragged again.
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        triangle58_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The piece 53 pixels lower at the same Left lies under this piece's bottom edge. Its
        ' value read with suffix h must have colour 3 or 4 and is stored in chiffre4h.
        If trg1 = 1 Then 'chiffre4h
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: this piece at Top 200, Left 130 matches a placed piece
                                ' at Top 253, Left 130.
                                If triangle58_3.Top + 53 = ctrl3.Top And triangle58_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        triangle58_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Odd-suffix pieces (1, 3, 5) are never snap targets. Instead, any placed one at exactly
        ' this piece's position rejects the drop. This check also runs when nothing snapped, using
        ' the raw drop position.
        For h = 1 To 61 'reste
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle58_3 has suffix 3 itself.
                            ' Once the snap disables it, it would otherwise match its own position
                            ' and always be rejected.
                            If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                triangle58_3.Enabled = True
                                triangle58_3.Top = triangle58_2.Top
                                triangle58_3.Left = triangle58_2.Left
                                triangle58_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A snap to the right of a piece opens one calculation view. Row 1 pairs the snapped
        ' neighbour's value with this piece's left value. Row 2 pairs the right-hand neighbour
        ' with the right value, and row 3 pairs the piece below with the bottom value.
        If trg1 = 1 Then
            ' A new calculseul instance is created for each successful placement, and this handler
            ' keeps no reference to it after returning.
            Dim calcul_seul2 As New calculseul
            calcul_seul2.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division, as the inline notes say.
            If operation = 1 Then  'addition
                calcul_seul2.chiffre1.Text = chiffre2d
                calcul_seul2.chiffre2.Text = chiffre1g
                calcul_seul2.signe1.Text = "+"
            ElseIf operation = 2 Then  'soustraction
                ' For subtraction and division the larger value goes first. On a tie the else
                ' branch runs, which puts the same value in both fields. Example: chiffre2d 5 with
                ' chiffre1g 1 gives 5 - 1, while chiffre2d 0 gives 1 - 0.
                If chiffre2d > chiffre1g Then
                    calcul_seul2.chiffre1.Text = chiffre2d
                    calcul_seul2.chiffre2.Text = chiffre1g
                Else
                    calcul_seul2.chiffre1.Text = chiffre1g
                    calcul_seul2.chiffre2.Text = chiffre2d
                End If
                calcul_seul2.signe1.Text = "-"
            ElseIf operation = 3 Then  'multiplication
                ' Randomize reseeds Rnd from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. That picks one of the two operand orders at random.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul2.chiffre1.Text = chiffre2d
                    calcul_seul2.chiffre2.Text = chiffre1g
                Else
                    calcul_seul2.chiffre1.Text = chiffre1g
                    calcul_seul2.chiffre2.Text = chiffre2d
                End If

                calcul_seul2.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                If chiffre2d > chiffre1g Then
                    calcul_seul2.chiffre1.Text = chiffre2d
                    calcul_seul2.chiffre2.Text = chiffre1g
                Else
                    calcul_seul2.chiffre1.Text = chiffre1g
                    calcul_seul2.chiffre2.Text = chiffre2d
                End If

                calcul_seul2.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found, and it follows the same
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then  'addition
                    calcul_seul2.chiffre3.Text = chiffre3g
                    calcul_seul2.chiffre4.Text = chiffre1d
                    calcul_seul2.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then
                        calcul_seul2.chiffre3.Text = chiffre3g
                        calcul_seul2.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre3.Text = chiffre1d
                        calcul_seul2.chiffre4.Text = chiffre3g
                    End If

                    calcul_seul2.signe2.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    ' Each row draws its own order, so rows in one view can come out in different
                    ' orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul2.chiffre3.Text = chiffre3g
                        calcul_seul2.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre3.Text = chiffre1d
                        calcul_seul2.chiffre4.Text = chiffre3g
                    End If

                    calcul_seul2.signe2.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        calcul_seul2.chiffre3.Text = chiffre3g
                        calcul_seul2.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre3.Text = chiffre1d
                        calcul_seul2.chiffre4.Text = chiffre3g
                    End If

                    calcul_seul2.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs chiffre4h with the bottom value chiffre1b, which is 8. Example: a
            ' neighbour value of 3 gives 8 - 3 for subtraction and 8 : 3 for division.
            If trh1 = 1 Then
                If operation = 1 Then  'addition
                    calcul_seul2.chiffre5.Text = chiffre4h
                    calcul_seul2.chiffre6.Text = chiffre1b
                    calcul_seul2.signe3.Text = "+"
                ElseIf operation = 2 Then  'soustraction
                    If chiffre4h > chiffre1b Then
                        calcul_seul2.chiffre5.Text = chiffre4h
                        calcul_seul2.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul2.chiffre5.Text = chiffre1b
                        calcul_seul2.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul2.signe3.Text = "-"
                ElseIf operation = 3 Then  'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul2.chiffre5.Text = chiffre4h
                        calcul_seul2.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul2.chiffre5.Text = chiffre1b
                        calcul_seul2.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul2.signe3.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then
                        calcul_seul2.chiffre5.Text = chiffre4h
                        calcul_seul2.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul2.chiffre5.Text = chiffre1b
                        calcul_seul2.chiffre6.Text = chiffre4h
                    End If

                    calcul_seul2.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" in both operands and the result, and the result
            ' box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calcul_seul2.chiffre3.Text = "/"
                calcul_seul2.chiffre4.Text = "/"
                calcul_seul2.resultat2.Text = "/"
                calcul_seul2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul_seul2.chiffre5.Text = "/"
                calcul_seul2.chiffre6.Text = "/"
                calcul_seul2.resultat3.Text = "/"
                calcul_seul2.resultat3.Enabled = False
            End If

            ' The total is disabled only when rows 2 and 3 are both absent, leaving row 1 alone.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul2.total.Text = "/"
                calcul_seul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Rows shown as "/" get no label.
            If chiffremultiple = 1 Then
                calcul_seul2.m1.Text = nombrechiffre & " x"
                calcul_seul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul2.m3.Text = nombrechiffre & " x"
                    calcul_seul2.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul_seul2.m5.Text = nombrechiffre & " x"
                    calcul_seul2.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second attempt, tried only when the first found no target: the piece sits against the
        ' left side of a placed piece. The target is the control's Left minus 30, with the same
        ' 10-pixel tolerance. The neighbour's left-edge value (suffix g) is accepted for any
        ' colour from 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a control at Left 100, Top 200 gives target Left 70. A
                                ' drop at Left 62, Top 208 differs by -8 and 8, so the piece snaps
                                ' to Left 70, Top 200.
                                If triangle58_3.Top - ctrl.Top <= 10 And triangle58_3.Top - ctrl.Top >= -10 And triangle58_3.Left - (ctrl.Left - 30) <= 10 And triangle58_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_3.Top = ctrl.Top
                                        triangle58_3.Left = ctrl.Left - 30
                                        triangle58_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 by this attempt and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a placed piece exactly 30 pixels to the left, the side away from the
            ' snapped target. Its right-edge value (suffix d, colour 2 or 4) goes into chiffre3d
            ' and is paired with this piece's left value.
            If trg2 = 1 Then 'chiffre3d
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_3.Left - 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same bottom-edge check as in the first attempt, recorded in trh2.
            If trg2 = 1 Then 'chiffre4h
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle58_3.Top + 53 = ctrl3.Top And triangle58_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-overlap check, applied to the position after this attempt's
            ' snap.
            For h = 1 To 61 'reste
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                    triangle58_3.Enabled = True
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    triangle58_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 now pairs chiffre2g with this piece's right value chiffre1d. Row 2 pairs
            ' chiffre3d with its left value chiffre1g, and row 3 is built as in the first attempt.
            If trg2 = 1 Then
                Dim calcul_seul2 As New calculseul
                calcul_seul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then 'addition
                    calcul_seul2.chiffre1.Text = chiffre2g
                    calcul_seul2.chiffre2.Text = chiffre1d
                    calcul_seul2.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2g > chiffre1d Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication 
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then 'addition
                        calcul_seul2.chiffre3.Text = chiffre3d
                        calcul_seul2.chiffre4.Text = chiffre1g
                        calcul_seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication 
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then 'addition
                        calcul_seul2.chiffre5.Text = chiffre4h
                        calcul_seul2.chiffre6.Text = chiffre1b
                        calcul_seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication 
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calcul_seul2.chiffre3.Text = "/"
                    calcul_seul2.chiffre4.Text = "/"
                    calcul_seul2.resultat2.Text = "/"
                    calcul_seul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_seul2.chiffre5.Text = "/"
                    calcul_seul2.chiffre6.Text = "/"
                    calcul_seul2.resultat3.Text = "/"
                    calcul_seul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul2.total.Text = "/"
                    calcul_seul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul2.m1.Text = nombrechiffre & " x"
                    calcul_seul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seul2.m3.Text = nombrechiffre & " x"
                        calcul_seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul2.m5.Text = nombrechiffre & " x"
                        calcul_seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, tried only when neither side attempt snapped: the piece sits on top of a
        ' placed piece. The test uses Top - ctrl.Top + 53, so the target Top is 53 pixels above
        ' the control, with the 10-pixel tolerance on both axes. Example: a control at Top 300,
        ' Left 100 and a drop at Top 250, Left 104 give 3 and 4, so the piece snaps to Top 247,
        ' Left 100.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle58_3.Top - ctrl.Top + 53 <= 10 And triangle58_3.Top - ctrl.Top + 53 >= -10 And triangle58_3.Left - ctrl.Left <= 10 And triangle58_3.Left - ctrl.Left >= -10 Then
                                    ' The lower piece's value read with suffix h must have colour
                                    ' 3 or 4, the same rule as in the bottom checks, and it
                                    ' becomes chiffre2h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Moving the piece to exactly 53 pixels above the control
                                        ' keeps it on the same grid that the exact side checks
                                        ' expect.
                                        triangle58_3.Top = ctrl.Top - 53
                                        triangle58_3.Left = ctrl.Left
                                        triangle58_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: a placed piece exactly 30 pixels to the left with a right-edge
            ' colour of 2 or 4 sets chiffre3d and trd3.
            If trg3 = 1 Then 'deuxieme_chiffre droit
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_3.Left - 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour: a placed piece at exactly Left + 30 is checked with suffix g
            ' and colours 1 to 4. Its value is stored in chiffre3g, and trd3 is set here as well.
            If trg3 = 1 Then 'deuxieme_chiffre gauche
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle58_3.Left + 30 = ctrl3.Left And triangle58_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-overlap check, applied after the snap on top of a piece.
            For h = 1 To 61 'reste
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                    triangle58_3.Enabled = True
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    triangle58_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2h with the bottom value chiffre1b because the piece rests on the
            ' control below it. Row 2 pairs chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim calcul_seul2 As New calculseul
                calcul_seul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Operand order and signs follow the same rules as in the first two views.
                If operation = 1 Then 'addition
                    calcul_seul2.chiffre1.Text = chiffre2h
                    calcul_seul2.chiffre2.Text = chiffre1b
                    calcul_seul2.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2h > chiffre1b Then
                        calcul_seul2.chiffre1.Text = chiffre2h
                        calcul_seul2.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1b
                        calcul_seul2.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication 
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul2.chiffre1.Text = chiffre2h
                        calcul_seul2.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1b
                        calcul_seul2.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul2.signe1.Text = "x"
                ElseIf operation = 4 Then 'division 
                    If chiffre2h > chiffre1b Then
                        calcul_seul2.chiffre1.Text = chiffre2h
                        calcul_seul2.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1b
                        calcul_seul2.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul2.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then 'addition
                        calcul_seul2.chiffre3.Text = chiffre3d
                        calcul_seul2.chiffre4.Text = chiffre1g
                        calcul_seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication 
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division 
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then 'addition
                        calcul_seul2.chiffre5.Text = chiffre4h
                        calcul_seul2.chiffre6.Text = chiffre1b
                        calcul_seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication 
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = ":"
                    End If
                End If
                ' As before, missing rows show "/" and their result boxes are disabled.
                If trd3 = 0 Then
                    calcul_seul2.chiffre3.Text = "/"
                    calcul_seul2.chiffre4.Text = "/"
                    calcul_seul2.resultat2.Text = "/"
                    calcul_seul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul2.chiffre5.Text = "/"
                    calcul_seul2.chiffre6.Text = "/"
                    calcul_seul2.resultat3.Text = "/"
                    calcul_seul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul2.total.Text = "/"
                    calcul_seul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul2.m1.Text = nombrechiffre & " x"
                    calcul_seul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul2.m3.Text = nombrechiffre & " x"
                        calcul_seul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul_seul2.m5.Text = nombrechiffre & " x"
                        calcul_seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises once per successful snap. A rejection that left through Exit Sub never
        ' reaches this point, even if a snap flag had already been set.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt found a target in range, so the piece returns to triangle58_2's position. It
        ' is still enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_3.Top = triangle58_2.Top
            triangle58_3.Left = triangle58_2.Left
        End If

    End Sub

End Class
