' Handles the release of the draggable triangle29_1 piece on Panel1. It tries to snap the piece
' against an already placed piece and checks that the touching edges match. When they do, it opens
' a calculseul form with one arithmetic exercise row per matched edge. Three placements are tried
' in turn: 30 px to the right of a placed piece, 30 px to its left, then 53 px above it, and each
' later attempt runs only when the earlier ones snapped nothing. Every edge test sets couleur1 (or
' chiffre) before calling couleur_triangle (or chiffrage), then reads couleur (or chiffreg,
' chiffred, chiffreh) back, and the scans treat a disabled piece as placed. A mismatch or an
' overlap sends triangle29_1 back to triangle29_2's position and leaves the handler; success
' leaves the piece disabled and increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle29_1. Only e.button 1 clears _mouseDown, while
    ''' values other than 1 and 2 still go through every snap check below.
    ''' </summary>
    Private Sub triangle29_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_1.MouseUpEvent
        ' One calculseul variable per placement attempt. At most one form is created per release,
        ' because the second and third attempts run only when the earlier ones snapped nothing.
        Dim calcul As calculseul
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        ' A right click swaps in triangle29_2. The snap checks below do not run for triangle29_1 on
        ' the same release.
        If e.button = 2 Then
            triangle29_1.Visible = False
            triangle29_2.Visible = True
            ' BringToFront raises triangle29_2 above the other controls in its container, so the
            ' swapped-in piece is not drawn behind them.
            triangle29_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags live outside this method and are zeroed on every release. trg1, trg2
        ' and trg3 record which placement snapped, and the trd and trh flags record which extra
        ' neighbour edges matched. The later branches test them for 0 as well as for 1, so a stale
        ' 1 from an earlier release would add rows to the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on triangle29_1's three edges, used as the piece's own operand in each
        ' exercise row. For example, in the first attempt the neighbour on the left supplies
        ' chiffre2d, which is paired with chiffre1g = 7.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1b = 3
        ' First attempt: place triangle29_1 30 px to the right of a placed piece. Candidate names
        ' carry even suffixes only, triangle1_2 up to triangle61_6, which makes 61 × 3 = 183
        ' names, and each name is found by scanning every control in Panel1.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                ' For a = 5 and b = 4 the name built here is triangle5_4.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only when it is disabled (placed) and its Top lies
                        ' above socle1.Top minus one piece height. For example, with socle1.Top =
                        ' 500 and triangle1_1.Height = 53 the candidate needs Top < 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle5_4 gives couleur1 = "coul5_4d". couleur1
                            ' must be set before couleur_triangle is called, because couleur is
                            ' read right after that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 px on both axes around the spot 30 px right
                            ' of the candidate. Example: a candidate at Left 100, Top 200 and a
                            ' release at Left 137, Top 195 give 137 − 130 = 7 and 195 − 200 = −5,
                            ' both inside, so the piece lands at Left 130, Top 200.
                            If triangle29_1.Top - ctrl.Top <= 10 And triangle29_1.Top - ctrl.Top >= -10 _
                               And triangle29_1.Left - (ctrl.Left + 30) <= 10 And triangle29_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's facing edge is accepted only when couleur is 2
                                ' or 4. Any other value rejects the drop at once: the piece goes
                                ' back and every remaining check, the form and the counter are
                                ' skipped.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre names the same edge as couleur1 so that chiffrage
                                    ' works on that edge. chiffred is read straight after the call
                                    ' and kept in chiffre2d for row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle29_1.Top = ctrl.Top
                                    triangle29_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the state
                                    ' every scan in this handler uses to recognise placed pieces.
                                    triangle29_1.Enabled = False
                                    ' The scan does not stop at a match. A later candidate that is
                                    ' also inside the window would move the piece again and
                                    ' overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' The current position of triangle29_2 serves as the return
                                    ' spot for a rejected drop.
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' With the piece snapped, look for a placed piece exactly 30 px to its right on the same
        ' row. Exact equality works here because the snap has just copied the candidate's Top and
        ' derived Left. This scan has no socle1 height limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This neighbour's left-facing edge touches triangle29_1, so
                                ' couleur1 ends in "g" here.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle29_1.Left + 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                    ' Accepted values are 3 or 4. On a mismatch the piece is also
                                    ' re-enabled, which undoes the placement made above, before
                                    ' the handler returns.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        ' chiffre3g becomes the neighbour operand of row 2, paired
                                        ' with chiffre1d = 3.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        triangle29_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' Third edge for this placement: a placed piece exactly 53 px below with the same Left,
        ' whose "h" edge must give couleur 1 or 4. Its number goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Example: with triangle29_1 at Top 200, the neighbour must sit at
                                ' Top 253.
                                If triangle29_1.Top + 53 = ctrl3.Top And triangle29_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        triangle29_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap check over the odd-suffixed pieces triangle1_1 to triangle61_5. If a placed one
        ' sits at exactly the same Top and Left, the drop is undone even after a snap with matched
        ' edges, so no form opens and the counter stays unchanged. The name test excludes
        ' triangle29_1, which is disabled after a snap and would otherwise always match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                triangle29_1.Enabled = True
                                triangle29_1.Top = triangle29_2.Top
                                triangle29_1.Left = triangle29_2.Left
                                triangle29_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Build the exercise form. Row 1 is always filled, and rows 2 and 3 only when their edge
        ' flag is 1. Show is called first, so the labels are filled on a form that is already
        ' displayed.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' operation picks the sign: 1 is +, 2 is −, 3 is x and 4 is :. Any other value leaves
            ' the row's labels as the form created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For − and : the larger number goes first. Example with chiffre2d = 4: the test 4
                ' > 7 fails, so the row reads 7 − 4. Equal values also take the Else branch and
                ' put the piece's own number first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts triangle29_1's own
                ' number first. Randomize without an argument reseeds from the system timer before
                ' each draw.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 follows the same ordering rules, pairing the right-hand neighbour's chiffre3g
            ' with chiffre1d.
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
            ' Row 3 pairs the number found below, chiffre4h, with chiffre1b under the same rules.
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
            ' A row with no matched neighbour shows "/" in both operands and in its result box.
            ' The result box is disabled, so it cannot take input.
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
            ' The total box is switched off only when both extra rows are missing. With one extra
            ' row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand pair in use gets a label of nombrechiffre
            ' followed by " x". For example, nombrechiffre = 10 makes m1 read "10 x". The m labels
            ' of unused rows are left untouched.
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
        ' Second attempt, run only when the first snapped nothing: place triangle29_1 30 px to the
        ' left of a placed piece, against that piece's "g" edge, which must give couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target Left is the candidate's Left minus 30. Example: a
                                ' candidate at Left 100 gives a target of 70, and a release at
                                ' Left 62 gives 62 − 70 = −8, which is inside the window.
                                If triangle29_1.Top - ctrl.Top <= 10 And triangle29_1.Top - ctrl.Top >= -10 _
                                   And triangle29_1.Left - (ctrl.Left - 30) <= 10 And triangle29_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_1.Top = ctrl.Top
                                        triangle29_1.Left = ctrl.Left - 30
                                        triangle29_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement, and nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next


            Next
            ' Second edge for the left placement: a placed piece exactly 30 px to the left of
            ' triangle29_1, whose "d" edge must give couleur 2 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle29_1.Left - 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' The piece exactly 53 px below, with the same Left, is tested on its "h" edge as in
            ' the first attempt, and its number goes to chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle29_1.Top + 53 = ctrl3.Top And triangle29_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Same overlap check as in the first attempt, now against the left-placed position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                    triangle29_1.Enabled = True
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    triangle29_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the left placement. Compared with the first attempt the edges swap sides:
            ' chiffre2g pairs with chiffre1d, chiffre3d with chiffre1g, and chiffre4h with
            ' chiffre1b.
            If trg2 = 1 Then
                calcul1 = New calculseul
                calcul1.Show()
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger number first for subtraction. Example: chiffre2g = 5 against
                    ' chiffre1d = 3 reads 5 − 3.
                    If chiffre2g > chiffre1d Then

                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip as in the first form: Int of 2 * Rnd() + 1 is 1 or 2 and
                    ' decides which operand comes first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If
                ' Row 2 pairs the far-left neighbour's chiffre3d with the piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs chiffre4h from the piece below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows get "/" and disabled result boxes, exactly as in the first form.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If
                ' The nombrechiffre prefixes go only on rows that hold real operands.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' Third attempt, run only when neither side placement snapped: put triangle29_1 53 px
        ' above a placed piece, against that piece's "h" edge, which must give couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' This tests Top − (ctrl.Top − 53) within ±10. Example: ctrl.Top =
                                ' 300 gives a target of 247, and a release at Top 250 yields 250 −
                                ' 300 + 53 = 3, so the piece snaps to Top 247 with ctrl's Left.
                                If triangle29_1.Top - ctrl.Top + 53 <= 10 And triangle29_1.Top - ctrl.Top + 53 >= -10 _
                                   And triangle29_1.Left - ctrl.Left <= 10 And triangle29_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top goes to 53 px above the candidate, the same vertical
                                        ' offset the other attempts use for the piece below.
                                        triangle29_1.Top = ctrl.Top - 53
                                        triangle29_1.Left = ctrl.Left
                                        triangle29_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next


            Next

            ' First side check for the raised piece: a placed piece exactly 30 px to its left
            ' whose "d" edge gives couleur 2 or 4. Its number goes to chiffre3d and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle29_1.Left - 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Second side check: a placed piece exactly 30 px to the right whose "g" edge gives
            ' couleur 3 or 4. Its number goes to chiffre3g, and it sets the same trd3 flag as the
            ' left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle29_1.Left + 30 = ctrl3.Left And triangle29_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same overlap check, now against the raised position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                    triangle29_1.Enabled = True
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    triangle29_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the placement above: row 1 pairs chiffre2h with chiffre1b, and row 2 pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 2 against chiffre1b = 3 fails the test, so the row
                    ' reads 3 − 2.
                    If chiffre2h > chiffre1b Then

                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same random operand order as in the other forms.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If

                    calcul2.signe1.Text = ":"
                End If
                If trd3 = 1 Then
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
                If trh3 = 1 Then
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
                ' trd3 still at 0 means neither side check matched, so row 2 is blanked.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The prefix rules are the same as in the other two forms.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any snap that reached this point has passed its edge and overlap checks, because
        ' failures leave the handler early. The running total in compteurtriangle goes up by one
        ' and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No snap at all, meaning the release was not within ±10 px of any valid spot, puts the
        ' piece back where triangle29_2 sits.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_1.Top = triangle29_2.Top
            triangle29_1.Left = triangle29_2.Left
        End If
    End Sub
End Class
