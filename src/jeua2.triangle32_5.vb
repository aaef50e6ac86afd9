' Handles the mouse release over the triangle32_5 piece on a puzzle board held in Panel1. A right
' click swaps the piece for triangle32_6. Any other release tries to snap it against a piece
' already placed, then builds arithmetic exercises from the values on the touching edges.
' Placement is tried in three orders: beside a piece on its left, beside a piece on its right,
' then above a piece. Each order is accepted only when the colour looked up through couleur1 and
' couleur_triangle() fits, and each is followed by exact-position searches for further neighbours.
' Both helpers are driven only through shared variables, written just before each call and read
' just after it, so that order must be kept. A successful snap opens a calculseul window filled
' according to operation and advances the piece counter, while a rejection or a failed snap
' returns the piece to the position of triangle32_2.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The three placement attempts run in a fixed order, and each later one runs only when the
    ''' earlier ones did not snap. Every exit through GoTo fin skips whatever attempts remain, the
    ''' counter update and the final reset.
    ''' </summary>
    Private Sub triangle32_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_5.MouseUpEvent
        ' Button 2 is the right button in the Visual Basic mouse constants. It swaps this piece for
        ' triangle32_6, and the placement logic below does not run for triangle32_5.
        If e.button = 2 Then
            triangle32_5.Visible = False
            triangle32_6.Visible = True
            triangle32_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. A release of any other button besides the
        ' right one still runs all the placement code below but leaves _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags are shared variables, so they are cleared on every release.
        ' trg1/trd1/trh1 belong to the first attempt, trg2/trd2/trh2 to the second and
        ' trg3/trd3/trh3 to the third; within each group trg marks the snap itself, and trd and
        ' trh mark the extra neighbours found afterwards.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge values are fixed at 1 on all three sides, so every exercise built
        ' below pairs a neighbour's value with 1; for example, with operation 1 and chiffre2d
        ' holding 4, the first row reads 4 + 1.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1
        ' First attempt: walk the 183 names triangle1_2 to triangle61_6, using even suffixes only.
        ' For each name it makes a full pass over Panel1.Controls to find the control carrying
        ' that name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Only disabled pieces count as placed. They must also sit higher than
                        ' socle1's top by more than one triangle1_1 height; with socle1.Top at 500
                        ' and a height of 53, only anchors with Top below 447 qualify.
                        If ctrl.enabled = False And ctrl.Top < socle1.top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle32_6 gives "32_6" and couleur1 becomes "coul32_6d". The d
                            ' suffix is the one used when this piece lands at the anchor's Left +
                            ' 30.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test below reads Couleur immediately after this call, so
                            ' couleur1 has to be assigned before it.
                            couleur_triangle()

                            ' The drop is accepted within 10 pixels either way of the spot 30
                            ' pixels right of the anchor on the same row. For example, an anchor
                            ' at Left 200, Top 100 takes a drop at Left 238, Top 95 (differences 8
                            ' and -5) and snaps it to 230, 100.
                            If triangle32_5.Top - ctrl.top <= 10 And triangle32_5.Top - ctrl.top >= -10 And (triangle32_5.Left - (ctrl.Left + 30)) <= 10 And (triangle32_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Couleur and couleur are one variable because Visual Basic names
                                ' are case-insensitive. For a d code only the values 3 or 4 pass.
                                If Couleur = 3 Or couleur = 4 Then

                                    ' chiffrage() is driven the same way as couleur_triangle():
                                    ' chiffre receives the same code string, and chiffred is read
                                    ' straight after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact anchor coordinates is what lets the
                                    ' neighbour searches below compare positions with plain
                                    ' equality instead of a tolerance.
                                    triangle32_5.Top = ctrl.Top
                                    triangle32_5.Left = ctrl.left + 30
                                    ' Disabling marks the piece as placed, the same test the scans
                                    ' apply to every other piece. It also means this piece now
                                    ' matches its own name in the overlap scan further down.
                                    triangle32_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch sends the piece back to triangle32_2's
                                    ' position and leaves the handler at once, so no exercise
                                    ' window opens and the counter does not move.
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    GoTo fin
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for the first attempt: a placed piece exactly 30 pixels to the right on
        ' the same row, tested with its g code. Unlike the anchor scan, no height limit against
        ' socle1 applies here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In panel1.controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Only an exact match counts: with this piece snapped to Left 230,
                                ' Top 100, only a piece at Left 260, Top 100 qualifies.
                                If triangle32_5.Left + 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                    ' For a g code the values 1 or 4 pass. A mismatch undoes the
                                    ' snap, re-enables the piece and exits, even though the anchor
                                    ' had already matched.
                                    If Couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row (chiffre3 and chiffre4)
                                        ' of the exercise window.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        triangle32_5.Enabled = True
                                        GoTo fin
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour for the first attempt: a placed piece with the same Left and a Top
        ' exactly 53 greater, so a piece at Top 100 looks for one at Top 153.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In panel1.controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                ' The h suffix marks this lower neighbour; for triangle20_4 the
                                ' code string would be coul20_4h. Only Couleur 2 or 4 passes.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle32_5.Top + 53 = ctrl3.Top And triangle32_5.Left = ctrl3.Left Then
                                    If Couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row (chiffre5 and chiffre6).
                                        ' The second attempt writes the same variable.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        triangle32_5.Enabled = True
                                        GoTo fin
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not the first attempt snapped. If the piece now sits
        ' exactly on a placed piece with an odd suffix (_1, _3 or _5), it is re-enabled, sent to
        ' triangle32_2's position and the handler exits.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In panel1.controls

                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' The name test excludes this piece itself. It has suffix _5 and is
                            ' disabled after a snap, so without the exclusion it would always
                            ' match its own position.
                            If triangle32_5.top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                triangle32_5.Enabled = True
                                triangle32_5.Top = triangle32_2.Top
                                triangle32_5.Left = triangle32_2.Left
                                triangle32_5.Enabled = True
                                GoTo fin

                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Only a first attempt that snapped reaches this block, and every such release creates a
        ' new calculseul instance.
        If trg1 = 1 Then

            Dim calcul_seul As New calculseul
            ' The window is shown before its fields are filled. The assignments below still take
            ' effect because they set controls on this same instance.
            calcul_seul.Show()

            ' operation picks the exercise: 1 gives addition (+), 2 subtraction (-), 3
            ' multiplication (x) and 4 division (:). Any other value leaves this row's operand and
            ' sign boxes unset by this code.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater goes first; equal values take
                ' the Else branch, which displays the same pair. For example, chiffre2d 6 and
                ' chiffre1g 1 show as 6 - 1.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns a value from 0 up
                ' to but not including 1, Int(2 * Rnd() + 1) is always 1 or 2; Rnd 0.73 gives
                ' Int(2.46) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, with the greater one first, so 8
                ' and 1 show as 8 : 1.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found. It pairs
            ' chiffre3g with this piece's chiffre1d under the same ordering rules as the first
            ' row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d

                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random order, so two rows of one
                    ' window can come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d

                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g

                    End If
                    calcul_seul.signe2.Text = ":"
                End If

            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4h
                    calcul_seul.chiffre6.Text = chiffre1b
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = ":"
                End If

            End If

            ' A row without a neighbour shows "/" in both operands and in its result. Its result
            ' box is disabled so that it cannot be filled in.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If
            ' When only the first row is in use, the total box is also set to "/" and disabled;
            ' with at least one extra row it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand in use gets a multiplier label built from
            ' nombrechiffre, so 3 gives "3 x". m1 and m2 are always set, because the first row
            ' always exists in this window.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " " & "x"
                calcul_seul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = nombrechiffre & " " & "x"
                    calcul_seul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.Text = nombrechiffre & " " & "x"
                    calcul_seul.m6.Text = nombrechiffre & " " & "x"
                End If

            End If

        End If
        ' Second attempt, reached only when the first did not snap. Here the anchor lies to the
        ' right: the piece snaps 30 pixels left of it, and the anchor's g code must give Couleur 1
        ' or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.Top < socle1.top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The tolerance is again 10 pixels each way. An anchor at Left
                                ' 200, Top 100 takes a drop at Left 165, Top 108 (differences -5
                                ' and 8) and snaps it to 170, 100.
                                If (triangle32_5.Top - ctrl.top <= 10 And triangle32_5.Top - ctrl.top >= -10 And triangle32_5.Left - (ctrl.Left - 30) <= 10 And triangle32_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If Couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_5.Top = ctrl.Top
                                        triangle32_5.Left = ctrl.left - 30
                                        triangle32_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and nothing else in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        GoTo fin
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a neighbour exactly 30 pixels to the left on the same row, tested
            ' with its d code (3 or 4 pass).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In panel1.controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle32_5.Left - 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                        If Couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d becomes the second-row operand of this
                                            ' window, paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            GoTo fin
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for the lower neighbour with the same offset of 53 and the same h rule as
            ' in the first attempt.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle32_5.Top + 53 = ctrl3.Top And triangle32_5.Left = ctrl3.Left Then
                                        If Couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            GoTo fin
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as after the first attempt. It runs whenever the
            ' second attempt is reached, whether or not that attempt snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In panel1.controls

                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle32_5.top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                    triangle32_5.Enabled = True
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    triangle32_5.Enabled = True
                                    GoTo fin

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' This window is built the same way as the first one. Its rows pair chiffre2g with
            ' chiffre1d, chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then

                Dim calcul_seul2 As New calculseul
                calcul_seul2.Show()

                If operation = 1 Then
                    calcul_seul2.chiffre1.Text = chiffre2g
                    calcul_seul2.chiffre2.Text = chiffre1d
                    calcul_seul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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
                    If operation = 1 Then
                        calcul_seul2.chiffre3.Text = chiffre3d
                        calcul_seul2.chiffre4.Text = chiffre1g
                        calcul_seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g

                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                    If operation = 1 Then
                        calcul_seul2.chiffre5.Text = chiffre4h
                        calcul_seul2.chiffre6.Text = chiffre1b
                        calcul_seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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

                ' Rows without a neighbour are blanked with "/" and their result boxes disabled,
                ' as in the first window.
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
                ' Multiplier labels are added only for the rows in use, as in the first window.
                If chiffremultiple = 1 Then
                    calcul_seul2.m1.Text = nombrechiffre & " " & "x"
                    calcul_seul2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul_seul2.m3.Text = nombrechiffre & " " & "x"
                        calcul_seul2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul2.m5.Text = nombrechiffre & " " & "x"
                        calcul_seul2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If

        ' Third attempt, reached only when neither side snapped: the piece lands directly above an
        ' anchor, with the same Left and a Top 53 pixels higher. The anchor's h code must give
        ' Couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.Top < socle1.top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 centres the window on the spot above the anchor. A
                                ' drop at Top 50 over an anchor at Top 100 gives 50 - 100 + 53 =
                                ' 3, inside the ±10 range.
                                If triangle32_5.Top - ctrl.top + 53 <= 10 And triangle32_5.Top - ctrl.top + 53 >= -10 And triangle32_5.Left - ctrl.Left <= 10 And triangle32_5.Left - ctrl.Left >= -10 Then
                                    If Couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Continuing the example, the piece snaps to Top 47,
                                        ' exactly 53 above the anchor, so the searches below can
                                        ' use exact offsets.
                                        triangle32_5.Top = ctrl.Top - 53
                                        triangle32_5.Left = ctrl.left
                                        triangle32_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        GoTo fin
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In panel1.controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact match to the left: with the piece at Left 200 the
                                    ' neighbour must sit at Left 170 on the same Top, and it must
                                    ' give Couleur 3 or 4.
                                    If triangle32_5.Left - 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                        If Couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            GoTo fin
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a neighbour exactly 30 pixels to the right on the same row, tested
            ' with its g code (1 or 4 pass).
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle32_5.Left + 30 = ctrl3.Left And triangle32_5.Top = ctrl3.Top Then
                                        If Couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            GoTo fin
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check again, now for the third attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In panel1.controls

                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle32_5.top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                    triangle32_5.Enabled = True
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    triangle32_5.Enabled = True
                                    GoTo fin

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The third window's first row pairs chiffre2h with chiffre1b, and its second row uses
            ' chiffre3d with chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then

                Dim calcul_seul3 As New calculseul
                calcul_seul3.Show()

                If operation = 1 Then
                    calcul_seul3.chiffre1.Text = chiffre2h
                    calcul_seul3.chiffre2.Text = chiffre1b
                    calcul_seul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul_seul3.chiffre1.Text = chiffre2h
                        calcul_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1b
                        calcul_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul_seul3.chiffre1.Text = chiffre2h
                        calcul_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1b
                        calcul_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul_seul3.chiffre1.Text = chiffre2h
                        calcul_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1b
                        calcul_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul3.chiffre3.Text = chiffre3d
                        calcul_seul3.chiffre4.Text = chiffre1g
                        calcul_seul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g

                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g

                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul3.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul3.chiffre5.Text = chiffre4h
                        calcul_seul3.chiffre6.Text = chiffre1b
                        calcul_seul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul3.chiffre5.Text = chiffre4h
                            calcul_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1b
                            calcul_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul_seul3.chiffre5.Text = chiffre4h
                            calcul_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1b
                            calcul_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul3.chiffre5.Text = chiffre4h
                            calcul_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1b
                            calcul_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul3.signe3.Text = ":"
                    End If

                End If
                ' Rows without a neighbour are blanked and disabled as in the other two windows.
                If trd3 = 0 Then
                    calcul_seul3.chiffre3.Text = "/"
                    calcul_seul3.chiffre4.Text = "/"
                    calcul_seul3.resultat2.Text = "/"
                    calcul_seul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul3.chiffre5.Text = "/"
                    calcul_seul3.chiffre6.Text = "/"
                    calcul_seul3.resultat3.Text = "/"
                    calcul_seul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul3.total.Text = "/"
                    calcul_seul3.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the other two windows.
                If chiffremultiple = 1 Then
                    calcul_seul3.m1.Text = nombrechiffre & " " & "x"
                    calcul_seul3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul_seul3.m3.Text = nombrechiffre & " " & "x"
                        calcul_seul3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul3.m5.Text = nombrechiffre & " " & "x"
                        calcul_seul3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If
        ' The counter goes up by exactly one for each release that snapped, whichever attempt
        ' succeeded, and compteur shows the new total. Releases that jumped to fin never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt found an anchor within range, so the piece returns to triangle32_2's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_5.Top = triangle32_2.Top
            triangle32_5.Left = triangle32_2.Left
        End If

' Every rejection jumps here, skipping the counter update and the final reset above.
fin:
    End Sub
End Class
