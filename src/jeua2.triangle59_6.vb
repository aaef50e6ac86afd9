' Handles the mouse release of the triangle59_6 piece on Panel1: it tries to snap the piece
' against a triangle already placed, checks the piece's other sides against more placed triangles,
' rejects exact overlaps, and then opens a calculseul form with one arithmetic row for each
' matched side. Three placement cases are tried in turn, each only if the earlier ones snapped
' nothing: next to a placed triangle on its left, next to one on its right, then under one. Each
' neighbour lookup builds a name "triangleN_M", scans Panel1.Controls for it, and reads its colour
' and number through couleur_triangle and chiffrage via the shared couleur1, couleur and chiffre
' variables. A refused match sends the piece back to triangle59_1's position and ends the handler
' early; an accepted placement disables the piece and raises the on-screen counter.
Imports System.Math

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button 2 is handled first and returns at once; any other button value, not only 1, goes on
    ''' to the placement checks below.
    ''' </summary>
    Private Sub triangle59_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_6.MouseUpEvent
        ' The right button swaps this piece for triangle59_1 and brings that one to the front. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle59_6.Visible = False
            triangle59_1.Visible = True
            triangle59_1.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release clears _mouseDown, so after a right release it keeps its earlier
            ' value.
            _mouseDown = False
        End If



        'variables indiquant la présence d'une valeur réponse'
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers, one for each side: chiffre1g (1) is paired with a left
        ' neighbour's "d" number, chiffre1d (9) with a right neighbour's "g" number and chiffre1h
        ' (3) with the "b" number of the triangle above. Because they are fixed, every row of the
        ' calculation form uses one of them as an operand.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 3


        ' Case 1 looks for a placed triangle on the piece's left. Only odd names triangleN_1, _3
        ' and _5 for N from 1 to 61 are candidates, and only disabled controls count as placed.
        ' Each name costs a full pass over Panel1.Controls, so this scan walks the control list
        ' 183 times. The flags cleared above start at 0 on every release, so the later tests only
        ' see matches found during this one.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height test accepts only drops whose Top is more than one
                        ' triangle1_1 height above socle1's top; a piece released lower never
                        ' snaps in any case and is sent back to triangle59_1's position at the
                        ' end.
                        If ctrl.Enabled = False And triangle59_6.Top < socle1.top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so a
                            ' control named "triangle12_3" gives "coul12_3d". couleur is read
                            ' right after couleur_triangle returns, so couleur1 has to be set
                            ' before the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece must lie within 10 pixels of the spot 30 pixels right of
                            ' the placed triangle, at the same Top. Example: a triangle at Left
                            ' 100, Top 200 and a drop at Left 125, Top 205 give 125 - 130 = -5 and
                            ' 205 - 200 = 5, both in range, so the piece snaps to Left 130, Top
                            ' 200.
                            If triangle59_6.Top - ctrl.Top <= 10 And triangle59_6.Top - ctrl.Top >= -10 And triangle59_6.Left - (ctrl.Left + 30) <= 10 And triangle59_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any colour code from 1 to 4 is accepted on this side; any other
                                ' value for an in-range triangle refuses the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name in chiffre, and its result is
                                    ' read from chiffred, so chiffre must be assigned just before
                                    ' the call, as couleur1 is above.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_6.Top = ctrl.Top
                                    triangle59_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same state
                                    ' every neighbour accepted by these scans must be in.
                                    triangle59_6.Enabled = False

                                    trg1 = 1

                                Else

                                    ' A refused drop puts the piece at triangle59_1's coordinates
                                    ' and exits at once, so no later check runs, no form opens and
                                    ' the counter does not change.
                                    triangle59_6.Top = triangle59_1.Top

                                    triangle59_6.Left = triangle59_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once snapped next to a left neighbour, the piece's right side is checked: a disabled odd
        ' triangle exactly 30 pixels to its right on the same Top must have a "g" colour of 2 or
        ' 4, and its number becomes chiffre3g. The match is exact, not within 10 pixels, because
        ' the piece already sits on its snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a piece snapped at Left 130, Top 200 matches only a
                                ' triangle at Left 160, Top 200.
                                If triangle59_6.Left + 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Refusing this neighbour undoes the snap: the piece goes
                                        ' back to triangle59_1's position and is enabled again,
                                        ' since the snap disabled it, then the handler ends
                                        ' without counting.
                                        triangle59_6.Top = triangle59_1.Top

                                        triangle59_6.Left = triangle59_1.Left

                                        triangle59_6.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The same scheme for the triangle above: a disabled odd triangle whose Top is 53 less
        ' than the piece's, at the same Left, must have a "b" colour of 3 or 4, and its number
        ' becomes chiffre4b. A piece snapped at Top 200 matches a triangle at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle59_6.Top - 53 = ctrl3.Top And triangle59_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A wrong colour above undoes the snap exactly as a wrong
                                        ' right-hand colour does.
                                        triangle59_6.Top = triangle59_1.Top

                                        triangle59_6.Left = triangle59_1.Left

                                        triangle59_6.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs whether or not a snap happened: if a disabled even-numbered
        ' triangle (index 2, 4 or 6) sits at exactly the piece's Top and Left, the piece is
        ' enabled, sent back to triangle59_1's position and the handler ends. The name test keeps
        ' the piece from matching itself once the snap has disabled it.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And ctrl4.Name <> "triangle59_6" Then
                                triangle59_6.Enabled = True

                                triangle59_6.Top = triangle59_1.Top

                                triangle59_6.Left = triangle59_1.Left

                                triangle59_6.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If

                Next
            Next
        Next
        ' Opens a new calculseul form for the placement next to a left neighbour; each matched
        ' side fills one row. Row one pairs the left neighbour's chiffre2d with chiffre1g (1).
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation picks the sign: 1 adds in a fixed order, 2 and 4 put the operand that
            ' compares greater first, and 3 orders the operands at random. Any other value writes
            ' nothing into the row. With chiffre2d = 5 and operation 2, row one reads 5 - 1; with
            ' chiffre2d = 0 it reads 1 - 0.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When both operands are equal the Else branch runs and puts chiffre1g first,
                ' which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer; Rnd returns a value in [0, 1), so 2
                ' * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with about equal chance, which
                ' picks the operand shown first.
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
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row two is filled only if a right-hand neighbour was accepted; it pairs that
            ' neighbour's chiffre3g with chiffre1d (9) under the same ordering rules. With
            ' operation 4 and chiffre3g = 3, it reads 9 : 3.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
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
            ' Row three pairs the upper triangle's chiffre4b with chiffre1h (3) under the same
            ' rules; with operation 1 and chiffre4b = 7 it reads 7 + 3.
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
            ' A side without a neighbour shows "/" in its operands and result, and its result box
            ' is disabled so it cannot be answered. When both extra rows are empty the total box
            ' is disabled too, leaving row one alone.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its two m labels. m1 and m2 are set with no further test because row one exists
            ' whenever this block runs; rows two and three get theirs only if their neighbour
            ' matched.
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

        ' Case 2 is tried only when case 1 found no left neighbour: the piece snaps 30 pixels left
        ' of a placed triangle, within 10 pixels, if that triangle's "g" colour is 2 or 4. Its
        ' number becomes chiffre2g, and gauche is set to 1 only on this path.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_6.Top < socle1.top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a triangle at Left 100, Top 200 and a drop at Left 65,
                                ' Top 196 give 65 - 70 = -5 and 196 - 200 = -4, so the piece snaps
                                ' to Left 70, Top 200.
                                If triangle59_6.Top - ctrl.Top <= 10 And triangle59_6.Top - ctrl.Top >= -10 And triangle59_6.Left - (ctrl.Left - 30) <= 10 And triangle59_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle59_6.Top = ctrl.Top

                                        triangle59_6.Left = ctrl.Left - 30

                                        triangle59_6.Enabled = False

                                        trg2 = 1

                                        gauche = 1

                                    Else

                                        ' A triangle in range with a colour other than 2 or 4
                                        ' refuses the drop outright, so case 3 is never tried for
                                        ' this release.
                                        triangle59_6.Top = triangle59_1.Top

                                        triangle59_6.Left = triangle59_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With a right-hand neighbour found, the piece's left side is checked against a
            ' disabled odd triangle exactly 30 pixels to its left; any "d" colour from 1 to 4 is
            ' accepted and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_6.Left - 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle59_6.Top = triangle59_1.Top

                                            triangle59_6.Left = triangle59_1.Left

                                            triangle59_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The triangle above is checked as in case 1, at Top - 53 with a "b" colour of 3 or 4;
            ' it writes chiffre4b again, and trh2 records the match.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle59_6.Top - 53 = ctrl3.Top And triangle59_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle59_6.Top = triangle59_1.Top

                                            triangle59_6.Left = triangle59_1.Left

                                            triangle59_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same exact-overlap rejection as in case 1; it also runs when case 2 snapped
            ' nothing, so an unplaced piece can be sent back here before case 3 is tried.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And ctrl4.Name <> "triangle59_6" Then
                                    triangle59_6.Enabled = True

                                    triangle59_6.Top = triangle59_1.Top

                                    triangle59_6.Left = triangle59_1.Left

                                    triangle59_6.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The rows mirror case 1 with the sides swapped: row one pairs the right neighbour's
            ' chiffre2g with chiffre1d (9), row two the left neighbour's chiffre3d with chiffre1g
            ' (1), and row three chiffre4b with chiffre1h (3). With operation 2 and chiffre2g = 4,
            ' row one reads 9 - 4.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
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
                ' Unmatched sides in case 2 get the same "/" placeholders and disabled boxes as in
                ' case 1.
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
                ' The m labels for case 2 follow the same rule as in case 1.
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

        ' Case 3 runs only when neither side snap happened: the piece can sit right under a placed
        ' triangle. The target Top is that triangle's Top plus 53, matched within 10 pixels on
        ' both axes, and the triangle's "b" colour must be 3 or 4; its number becomes chiffre2b.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_6.Top < socle1.top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a triangle at Left 100, Top 147 and a drop at Left 104,
                                ' Top 205 give 205 - 147 - 53 = 5 and 104 - 100 = 4, so the piece
                                ' snaps to Left 100, Top 200.
                                If triangle59_6.Top - ctrl.Top - 53 <= 10 And triangle59_6.Top - ctrl.Top - 53 >= -10 And triangle59_6.Left - (ctrl.Left) <= 10 And triangle59_6.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle59_6.Top = ctrl.Top + 53

                                        triangle59_6.Left = ctrl.Left

                                        triangle59_6.Enabled = False

                                        trg3 = 1
                                    Else

                                        ' A refused drop in case 3 sends the piece back to
                                        ' triangle59_1's position without touching Enabled, and
                                        ' the handler ends.
                                        triangle59_6.Top = triangle59_1.Top

                                        triangle59_6.Left = triangle59_1.Left


                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping under a triangle, a left neighbour exactly 30 pixels to the left with
            ' any "d" colour from 1 to 4 gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_6.Left - 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle59_6.Top = triangle59_1.Top

                                            triangle59_6.Left = triangle59_1.Left

                                            triangle59_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour, exactly 30 pixels to the right on the same Top, must have a "g"
            ' colour of 2 or 4; its number becomes chiffre4g and is recorded in trh3, so it is
            ' shown in row three.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_6.Left + 30 = ctrl3.Left And triangle59_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle59_6.Top = triangle59_1.Top

                                            triangle59_6.Left = triangle59_1.Left

                                            triangle59_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection runs once more; if it passes and no case snapped, the block
            ' after this one sends the piece back to triangle59_1's position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And ctrl4.Name <> "triangle59_6" Then
                                    triangle59_6.Enabled = True

                                    triangle59_6.Top = triangle59_1.Top

                                    triangle59_6.Left = triangle59_1.Left

                                    triangle59_6.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Row one of case 3 pairs the upper triangle's chiffre2b with chiffre1h (3), row two
            ' the left neighbour's chiffre3d with chiffre1g (1), and row three the right
            ' neighbour's chiffre4g with chiffre1d (9). With operation 3 and chiffre2b = 6, row
            ' one shows 6 x 3 or 3 x 6.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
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
                ' Unmatched sides in case 3 get the same "/" treatment, and the total box is
                ' disabled when both are missing.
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

        ' No case snapped, so the piece goes back to triangle59_1's position; Enabled is not
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_6.Top = triangle59_1.Top

            triangle59_6.Left = triangle59_1.Left
        End If

        ' The counter rises by one for each accepted placement, whichever case succeeded. Paths
        ' that ended with Exit Sub never get here, so refused or overlapping drops are not
        ' counted; compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
