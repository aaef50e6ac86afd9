' Handles the mouse release over puzzle piece triangle35_1 inside Panel1. It snaps the piece
' against a piece already placed there and fills a calculseul exercise form with the numbers on
' the touching edges. Three anchor attempts run in a fixed order: a placed piece on the left, then
' on the right, then below. Each later attempt runs only if the earlier ones accepted nothing.
' Acceptance depends on couleur_triangle and chiffrage, which communicate through the shared
' fields couleur1/couleur and chiffre/chiffred/chiffreg/chiffreh. Any rejection moves the piece
' onto triangle35_2's position, and a successful drop disables the piece and advances the
' placed-piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A right release swaps pieces. Any other release first clears the nine match flags. It then
    ''' tries one anchor attempt after another and may show one exercise form. A control counts as
    ''' placed when it is disabled. This handler disables triangle35_1 itself when it snaps the
    ''' piece.
    ''' </summary>
    Private Sub triangle35_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_1.MouseUpEvent
        ' These are the exercise forms for the left, right and below attempts. The gating flags
        ' allow at most one to be created per call: calculd needs trg1 = 0, and calculh needs both
        ' trg1 and trg2 to be 0.
        Dim calcul As calculseul
        Dim calculd As calculseul
        Dim calculh As calculseul

        ' The right button swaps this piece for triangle35_2 and brings that one to the front. The
        ' placement checks below do not run for the same event.
        If e.button = 2 Then
            triangle35_1.Visible = False
            triangle35_2.Visible = True
            triangle35_2.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears _mouseDown. A release of any other button except the right
        ' one still runs every placement check below but leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False


        ' The flags are cleared on every release because the later blocks read them to choose what
        ' runs. trgN marks the anchor accepted in attempt N, trdN a matched neighbour at the side,
        ' and trhN a matched neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers: 4 on the left edge (g), 3 on the right edge (d)
        ' and 9 on the bottom edge (b). Each exercise row pairs one of them with the number read
        ' from the neighbour edge that touches it.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1b = 9


        ' Attempt 1 walks every name triangleA_B with A from 1 to 61 and B in 2, 4, 6, the
        ' even-suffixed pieces. Each name costs a full pass over Panel1.Controls, so there are 183
        ' passes, and a matching name is found by comparing Name strings.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be placed (disabled), and its Top must lie more than one
                        ' piece height above socle1's Top. The neighbour scans further down drop
                        ' this height limit and only require the piece to be disabled.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and the key "coul12_4d". The length 12
                            ' only needs to reach the end of the name. The trailing letter d, g or
                            ' h selects which edge of the anchor is asked about.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called on every placed candidate before the
                            ' position test. couleur is read right after this call, so couleur1
                            ' must be set first.
                            couleur_triangle()

                            ' The drop is accepted if it lands within 10 pixels, either way, of
                            ' the spot 30 pixels right of the anchor at the same Top. For example,
                            ' with the anchor at Left 200 and Top 100, a drop at Left 236 and Top
                            ' 104 passes (6 and 4), while Left 242 fails (12).
                            If triangle35_1.Top - ctrl.Top <= 10 And triangle35_1.Top - ctrl.Top >= -10 And triangle35_1.Left - (ctrl.Left + 30) <= 10 And triangle35_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' couleur 1 or 4 accepts the anchor's right edge. Any other value
                                ' sends the piece back and leaves the handler, so no exercise is
                                ' shown and the counter does not change.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the key in chiffre, and its result is
                                    ' read from chiffred. That result is copied into chiffre2d at
                                    ' once, because the neighbour scans call chiffrage again and
                                    ' overwrite the shared outputs.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets every later neighbour and
                                    ' overlap test use plain equality instead of a tolerance.
                                    triangle35_1.Top = ctrl.Top
                                    triangle35_1.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test every scan applies to other pieces. Later rejection
                                    ' paths must re-enable it.
                                    triangle35_1.Enabled = False
                                    trg1 = 1
                                Else

                                    ' On rejection, the piece is placed at triangle35_2's position
                                    ' and the handler returns before any flag is read or the
                                    ' counter is changed.
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left

                                    Exit Sub

                                End If
                            End If


                        End If
                    End If
                Next ctrl

            Next b

        Next a

        ' The neighbour scans run only after an anchor was accepted, and they use exact positions
        ' because the snap above made this piece's coordinates exact.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' A neighbour whose Left is exactly 30 larger at the same Top
                                ' touches this piece's right edge. Its left edge (g) must have
                                ' couleur 3 or 4, and its number goes to chiffre3g.
                                If triangle35_1.Left + 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' By this point the anchor step has already disabled the
                                        ' piece, so this rejection path turns Enabled back on as
                                        ' it moves the piece away.
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        triangle35_1.Enabled = True

                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If


                    Next ctrl2

                Next d

            Next c
        End If

        ' A neighbour below has a Top exactly 53 larger and the same Left. Its top edge (h) must
        ' have couleur 2 or 4, and its number goes to chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' For example, with this piece snapped to Top 100 and Left 230,
                                ' only a placed piece at Top 153 and Left 230 qualifies.
                                If triangle35_1.Top + 53 = ctrl3.Top And triangle35_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        triangle35_1.Enabled = True

                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next ctrl3
                Next g
            Next f
        End If


        ' This is the overlap check over the odd-suffixed pieces (B = 1, 3, 5). If another placed
        ' piece sits at exactly this position, this piece is sent back and no exercise is built.
        ' The check runs whether or not an anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then

                                ' Re-enabling undoes the placed mark that the anchor step may have
                                ' set, so the piece can be picked up again.
                                triangle35_1.Enabled = True

                                triangle35_1.Top = triangle35_2.Top
                                triangle35_1.Left = triangle35_2.Left

                                triangle35_1.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If
                Next ctrl4

            Next i

        Next h


        ' One calculseul form is created per accepted anchor. Row 1 always pairs the anchor's edge
        ' with this piece's facing edge, while rows 2 and 3 are filled only if trd1 or trh1
        ' matched.
        If trg1 = 1 Then

            calcul = New calculseul()
            calcul.Show()

            ' operation selects the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves row 1's operand and sign fields unset by this code.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value is written first. For example, chiffre2d = 7
                ' against chiffre1g = 4 gives "7 - 4", while 2 against 4 gives "4 - 2". A tie
                ' takes the else branch, which writes the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2. This coin flip decides which factor is
                ' written first.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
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


            ' Row 2 pairs the right neighbour's left-edge number (chiffre3g) with this piece's
            ' right edge (chiffre1d) and applies the same ordering rules as row 1.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
            ' Row 3 pairs the below neighbour's top-edge number (chiffre4h) with this piece's
            ' bottom edge (chiffre1b).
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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

            ' An unmatched row gets "/" in both operands and its result box, and the result box is
            ' disabled. total is disabled only when both optional rows are empty.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every operand box that is shown gets the label
            ' nombrechiffre & " x". The labels for rows 2 and 3 are set only when those rows
            ' matched.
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

        ' Attempt 2 runs only when attempt 1 accepted no left anchor. It looks for a placed piece
        ' on this piece's right and tests that anchor's left edge (g) against couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is 30 pixels left of the anchor at the same Top,
                                ' with a tolerance of 10. For example, with the anchor at Left 200
                                ' the target is 170: a drop at 163 passes (-7) and one at 158
                                ' fails (-12).
                                If triangle35_1.Top - ctrl.Top <= 10 And triangle35_1.Top - ctrl.Top >= -10 And triangle35_1.Left - (ctrl.Left - 30) <= 10 And triangle35_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-edge number is read from chiffreg and
                                        ' kept as chiffre2g for row 1.
                                        chiffre2g = chiffreg
                                        triangle35_1.Top = ctrl.Top
                                        triangle35_1.Left = ctrl.Left - 30

                                        triangle35_1.Enabled = False
                                        trg2 = 1
                                        ' Among the three attempts, only this one assigns gauche.
                                        gauche = 1

                                    Else


                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left

                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next ctrl

                Next b

            Next a

            ' With the anchor on the right, the left neighbour sits at exactly Left - 30. Its
            ' right edge (d) must have couleur 1 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle35_1.Left - 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True

                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c
            End If

            ' The below-neighbour test is the same as in attempt 1, but it writes trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle35_1.Top + 53 = ctrl3.Top And triangle35_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True

                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If


            ' This is the same overlap rejection as after attempt 1, applied to the position
            ' snapped in attempt 2.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then

                                    triangle35_1.Enabled = True

                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left

                                    triangle35_1.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4

                Next i

            Next h

            ' Row 1 pairs the right anchor's left edge (chiffre2g) with this piece's right edge
            ' (chiffre1d).
            If trg2 = 1 Then

                calculd = New calculseul()
                calculd.Show()

                If operation = 1 Then
                    calculd.chiffre1.Text = chiffre2g
                    calculd.chiffre2.Text = chiffre1d
                    calculd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value comes first here as well. For example, chiffre2g = 2
                    ' against chiffre1d = 3 writes "3 - 2" or "3 : 2".
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If

                    calculd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The coin flip decides which of chiffre2g and chiffre1d is written first.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If

                    calculd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If

                    calculd.signe1.Text = ":"
                End If


                ' Row 2 pairs the left neighbour's right edge (chiffre3d) with this piece's left
                ' edge (chiffre1g).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If

                        calculd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If

                        calculd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If

                        calculd.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again pairs chiffre4h with this piece's bottom edge, chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre5.Text = chiffre4h
                        calculd.chiffre6.Text = chiffre1b
                        calculd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If

                        calculd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If

                        calculd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If

                        calculd.signe3.Text = ":"
                    End If
                End If

                ' The placeholder rules match those of attempt 1 and use the trd2 and trh2 flags.
                If trd2 = 0 Then
                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculd.total.Text = "/"
                    calculd.total.Enabled = False
                End If

                ' The label rules match those of attempt 1 and use trd2 and trh2 to decide which
                ' rows get labels.
                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        ' Attempt 3 runs only when both side attempts failed. The anchor must lie below, with this
        ' piece's Top within 10 pixels of 53 above it and its Left within 10 of the anchor's. The
        ' anchor's top edge (h) must have couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' For example, with the anchor at Top 300, a drop at Top 250 gives
                                ' 250 - 300 + 53 = 3 and passes. Top 240 gives -7 and also passes,
                                ' while Top 235 gives -12 and fails.
                                If triangle35_1.Top - ctrl.Top + 53 <= 10 And triangle35_1.Top - ctrl.Top + 53 >= -10 And triangle35_1.Left - ctrl.Left <= 10 And triangle35_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap places this piece exactly 53 above the anchor
                                        ' in the same column, so its bottom edge rests on the
                                        ' anchor's top edge.
                                        triangle35_1.Top = ctrl.Top - 53
                                        triangle35_1.Left = ctrl.Left

                                        triangle35_1.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left

                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next ctrl

                Next b

            Next a

            ' The left neighbour sits at exactly Left - 30. Its right edge (d) must have couleur 1
            ' or 4, and the match sets trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle35_1.Left - 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True

                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c
            End If

            ' This is the right-neighbour test at exactly Left + 30, with that piece's left edge
            ' (g) checked against couleur 3 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle35_1.Left + 30 = ctrl3.Left And triangle35_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True

                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If


            ' This is the same overlap rejection once more, applied to the position snapped in
            ' attempt 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then

                                    triangle35_1.Enabled = True

                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left

                                    triangle35_1.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4

                Next i

            Next h

            ' Row 1 pairs the below anchor's top edge (chiffre2h) with this piece's bottom edge
            ' (chiffre1b).
            If trg3 = 1 Then

                calculh = New calculseul()
                calculh.Show()

                If operation = 1 Then
                    calculh.chiffre1.Text = chiffre2h
                    calculh.chiffre2.Text = chiffre1b
                    calculh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h = 12 against chiffre1b = 9 gives "12 - 9". If
                    ' chiffre2h were 5, the row would read "9 - 5".
                    If chiffre2h > chiffre1b Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If

                    calculh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If

                    calculh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If

                    calculh.signe1.Text = ":"
                End If


                ' Row 2 is filled when trd3 is 1 and pairs chiffre3d with this piece's left edge
                ' (chiffre1g).
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculh.chiffre3.Text = chiffre3d
                        calculh.chiffre4.Text = chiffre1g
                        calculh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If

                        calculh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If

                        calculh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If

                        calculh.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1 and uses chiffre4h against chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculh.chiffre5.Text = chiffre4h
                        calculh.chiffre6.Text = chiffre1b
                        calculh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If

                        calculh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If

                        calculh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If

                        calculh.signe3.Text = ":"
                    End If
                End If

                ' The placeholder rules match those of the other attempts and use trd3 and trh3.
                If trd3 = 0 Then
                    calculh.chiffre3.Text = "/"
                    calculh.chiffre4.Text = "/"
                    calculh.resultat2.Text = "/"
                    calculh.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculh.chiffre5.Text = "/"
                    calculh.chiffre6.Text = "/"
                    calculh.resultat3.Text = "/"
                    calculh.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculh.total.Text = "/"
                    calculh.total.Enabled = False
                End If

                ' The label rules match those of the other attempts and use trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculh.m1.Text = nombrechiffre & " x"
                    calculh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calculh.m3.Text = nombrechiffre & " x"
                        calculh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calculh.m5.Text = nombrechiffre & " x"
                        calculh.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        ' The counter advances once per successful drop, whichever attempt accepted the anchor.
        ' compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no attempt accepted an anchor, the piece is moved onto triangle35_2's position. No
        ' step in this call disabled it, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_1.Top = triangle35_2.Top
            triangle35_1.Left = triangle35_2.Left
        End If


    End Sub

End Class
