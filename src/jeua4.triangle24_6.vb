' Handles the mouse release on triangle24_6, a control on Panel1: a right click swaps it for
' triangle24_1, and any other release tries to attach it beside a disabled odd-numbered triangle
' control. It tries three placements in order, to the right of such a triangle, to its left, then
' below it, snapping on a match within 10 pixels and then checking the two remaining sides against
' exact neighbours. For each neighbour it sets couleur1 or chiffre, calls couleur_triangle and
' chiffrage, and reads back couleur and a chiffreg, chiffred or chiffreb value. A refused code or
' an occupied even slot sends triangle24_6 back to triangle24_1's position and ends the handler.
' On success a calculseul form is filled with the matched pairs according to operation, and
' compteurtriangle goes up by one.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler keeps nothing of its own between releases: every flag and value is reset below
    ''' before the three placement attempts run. The piece's position at release is the only input
    ''' besides the shared form fields.
    ''' </summary>
    Private Sub triangle24_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_6.MouseUpEvent
        ' A right click hides this piece and shows triangle24_1 in its place. The rest of the
        ' handler does not run.
        If e.button = 2 Then triangle24_6.Visible = False : triangle24_1.Visible = True : triangle24_1.BringToFront() : Exit Sub
        ' Only a left release clears _mouseDown. A button other than 1 or 2 leaves it as it was
        ' but still runs the placement logic.
        If e.button = 1 Then _mouseDown = False
        ' The nine flags record, per attempt, whether the snap succeeded (trg1, trg2, trg3) and
        ' whether the second and third sides found a neighbour (trd, trh). They must start at 0 on
        ' every release, because later blocks and the calculseul rows are chosen only from these
        ' flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are triangle24_6's own numbers for its g, d and h sides. Each calculseul row pairs
        ' one of them with the number read from the neighbour that touches that side.
        chiffre1g = 4
        chiffre1d = 6
        chiffre1h = 9

        ' First attempt, placing triangle24_6 to the right of a triangle. Only names with an odd
        ' second index (triangleN_1, _3, _5, N up to 61) are tested. Each name is matched by a
        ' full scan of Panel1.Controls, so a name with no control is simply skipped.
        For a = 1 To 61 Step +1
            For b = 1 To 5 Step +2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as neighbours, since a snapped piece is
                        ' disabled. The Top test stops snapping when triangle24_6 is released
                        ' lower than one triangle1_1 height above socle1. VB's And evaluates both
                        ' sides here, which has no effect on the result.
                        If ctrl.Enabled = False And triangle24_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle", so
                            ' "triangle3_5" gives "coul3_5d". The length of 12 covers every name
                            ' here, since the longest is "triangle61_5".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read after this call, but only when the proximity test
                            ' below passes. The call still runs for every disabled odd triangle,
                            ' so couleur can hold a value from a triangle that is not near.
                            couleur_triangle()
                            ' The target spot is the triangle's Top and its Left plus 30, with 10
                            ' pixels of slack each way. Example: a triangle at (Top 100, Left 210)
                            ' gives the spot (100, 240). A release at (108, 245) differs by 8 and
                            ' 5 and passes, while (112, 245) fails on Top.
                            If triangle24_6.Top - ctrl.Top <= +10 And triangle24_6.Top - ctrl.Top >= -10 And triangle24_6.Left - (ctrl.Left + 30) <= +10 And triangle24_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 are accepted on this side. Any other code
                                ' sends triangle24_6 back to triangle24_1's position and ends the
                                ' handler at once, without a form or a count.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage turns the name in chiffre into chiffred. Its value
                                    ' is kept in chiffre2d, which is later paired with chiffre1g
                                    ' in the first calculseul row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates, so the neighbour scans
                                    ' below can use strict equality instead of a tolerance window.
                                    triangle24_6.Top = ctrl.Top
                                    triangle24_6.Left = ctrl.Left + 30
                                    ' Disabling marks triangle24_6 as placed. This is the same
                                    ' state the scans here look for in other triangles, so other
                                    ' pieces' handlers can use it as a neighbour.
                                    triangle24_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle24_6.Top = triangle24_1.Top
                                    triangle24_6.Left = triangle24_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'triangle suivant

        If trg1 = 1 Then
            ' Second side: a disabled odd triangle sitting exactly 30 pixels to the right on the
            ' same row. Its g code must be 1 or 4, and its number goes to chiffre3g.
            For c = 1 To 61 Step +1
                For d = 1 To 5 Step +2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Strict equality works only because the snap just set
                                ' triangle24_6 to exact coordinates. A neighbour that is off by
                                ' even one pixel is ignored instead of refused.
                                If triangle24_6.Left + 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' triangle24_6 was disabled by the snap, so this refusal
                                        ' path also re-enables it. Otherwise it would stay marked
                                        ' as placed at its home position.
                                        triangle24_6.Top = triangle24_1.Top
                                        triangle24_6.Left = triangle24_1.Left
                                        triangle24_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'triangle suivant

        If trg1 = 1 Then
            ' Third side: a disabled odd triangle whose Top is exactly 53 pixels above, at the
            ' same Left. Its b code must be 3 or 4, and its number goes to chiffre4b.
            For f = 1 To 61 Step +1
                For g = 1 To 5 Step +2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' The row step is 53 pixels. Example: triangle24_6 snapped at Top
                                ' 153 and Left 240 matches a triangle at Top 100 and Left 240.
                                If triangle24_6.Top - 53 = ctrl3.Top And triangle24_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle24_6.Top = triangle24_1.Top
                                        triangle24_6.Left = triangle24_1.Left
                                        triangle24_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Occupancy check: a disabled even-indexed triangle (_2, _4, _6) at exactly the same spot
        ' means the slot is taken. triangle24_6 itself is skipped by name, because after snapping
        ' it is disabled too.
        For h = 1 To 61 Step +1
            For i = 2 To 6 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' When the slot is taken, the snap is undone and the handler ends
                            ' before any form or count. The flags set above are then left unused
                            ' until the next release resets them.
                            If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_6" Then
                                triangle24_6.Enabled = True
                                triangle24_6.Top = triangle24_1.Top
                                triangle24_6.Left = triangle24_1.Left
                                triangle24_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul form is opened for each successful placement, and its fields are
            ' filled after Show.
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation selects the sign and the operand order. A value other than 1 to 4 leaves
            ' signe1 and the operands as the form created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. When the numbers are equal the
                ' Else branch runs, which gives the same text either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer before each draw. Rnd is in [0,1), so 2*Rnd()+1
                ' lies in [1,3) and Int gives 1 or 2. That picks one of the two operand orders
                ' with roughly equal odds.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                ' Division uses the same larger-first rule as subtraction.
                calculseul1.signe1.Text = ":"
            End If

            ' The second row exists only when a right-hand neighbour was matched. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d, using the same per-operation
            ' rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the number from the triangle above (chiffre4b) with this piece's
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' Missing rows are shown as "/" and their result box is disabled, so only the matched
            ' pairs take an answer.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' The total is disabled only when neither extra side matched, leaving the first row as
            ' the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a present row gets the label
            ' nombrechiffre followed by " x". Rows that are absent keep their labels unchanged.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when the right-hand snap did not happen: placing triangle24_6
        ' to the left of a disabled odd triangle.
        If trg1 = 0 Then


            'triangle suivant

            For a = 1 To 61 Step +1
                For b = 1 To 5 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target spot is the triangle's Left minus 30 on the same Top,
                                ' with the same 10-pixel slack. Example: a triangle at (100, 210)
                                ' gives the spot (100, 180), so a release at (95, 186) passes.
                                If triangle24_6.Top - ctrl.Top <= +10 And triangle24_6.Top - ctrl.Top >= -10 And triangle24_6.Left - (ctrl.Left - 30) <= +10 And triangle24_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' Here the triangle's g side touches this piece, so its
                                        ' number is later paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle24_6.Top = ctrl.Top
                                        triangle24_6.Left = ctrl.Left - 30
                                        triangle24_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read again in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle24_6.Top = triangle24_1.Top
                                        triangle24_6.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle suivant

            If trg2 = 1 Then
                ' The second side now lies to the left, 30 pixels back on the same row. The
                ' neighbour's d code must be 2 or 4, and its number goes to chiffre3d.
                For c = 1 To 61 Step +1
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' As in the first attempt, exact equality depends on the
                                    ' coordinates the snap just set.
                                    If triangle24_6.Left - 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_6.Top = triangle24_1.Top
                                            triangle24_6.Left = triangle24_1.Left
                                            triangle24_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle suivant

            If trg2 = 1 Then
                ' The triangle above is checked the same way as in the first attempt and writes
                ' the same chiffre4b.
                For f = 1 To 61 Step +1
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle24_6.Top - 53 = ctrl3.Top And triangle24_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle24_6.Top = triangle24_1.Top
                                            triangle24_6.Left = triangle24_1.Left
                                            triangle24_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same occupancy rule applies: an even triangle already at this exact spot undoes
            ' the left-hand snap and ends the handler.
            For h = 1 To 61 Step +1
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_6" Then
                                    triangle24_6.Enabled = True
                                    triangle24_6.Top = triangle24_1.Top
                                    triangle24_6.Left = triangle24_1.Left
                                    triangle24_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This form mirrors the first one, with the sides swapped to follow the left-hand
            ' placement.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul()
                calculseul2.Show()

                If operation = 1 Then
                    ' The first row pairs the right-hand triangle's chiffre2g with chiffre1d, the
                    ' side of triangle24_6 that faces it.
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        ' The second row pairs the left neighbour's chiffre3d with chiffre1g.
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        ' The third row is the same pairing as in the first attempt, chiffre4b
                        ' with chiffre1h.
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' These placeholders for missing rows follow the same rules as in the first form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The multiplier labels are filled only for the rows that exist, as in the first
                ' form.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third attempt, run only when neither side snap happened: placing triangle24_6 directly
        ' below a disabled odd triangle.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step +1
                For b = 1 To 5 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The target spot is 53 pixels below the triangle at the same
                                ' Left, with 10 pixels of slack. Example: a triangle at (100, 210)
                                ' gives (153, 210), so a release at (160, 205) passes.
                                If triangle24_6.Top - ctrl.Top - 53 <= +10 And triangle24_6.Top - ctrl.Top - 53 >= -10 And triangle24_6.Left - ctrl.Left <= +10 And triangle24_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap sets Top to exactly the row below, and this
                                        ' fixed position is what the exact neighbour tests that
                                        ' follow rely on.
                                        triangle24_6.Top = ctrl.Top + 53
                                        triangle24_6.Left = ctrl.Left
                                        triangle24_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_6.Top = triangle24_1.Top
                                        triangle24_6.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle suivant

            If trg3 = 1 Then
                ' With this placement the second side looks left, 30 pixels back on the same row.
                ' The d code must be 2 or 4, and the number goes to chiffre3d.
                For c = 1 To 61 Step +1
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle24_6.Left - 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_6.Top = triangle24_1.Top
                                            triangle24_6.Left = triangle24_1.Left
                                            triangle24_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle suivant

            If trg3 = 1 Then
                ' The third side looks right, 30 pixels ahead. The g code must be 1 or 4, and the
                ' number goes to chiffre4g.
                For f = 1 To 61 Step +1
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle24_6.Left + 30 = ctrl3.Left And triangle24_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle24_6.Top = triangle24_1.Top
                                            triangle24_6.Left = triangle24_1.Left
                                            triangle24_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check repeats for the placement below, and a match undoes it the same
            ' way.
            For h = 1 To 61 Step +1
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_6" Then
                                    triangle24_6.Enabled = True
                                    triangle24_6.Top = triangle24_1.Top
                                    triangle24_6.Left = triangle24_1.Left
                                    triangle24_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The third form puts the vertical pair first, then the left and right neighbours.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul()
                calculseul3.Show()

                If operation = 1 Then
                    ' The first row pairs the upper triangle's chiffre2b with chiffre1h.
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        ' The third row here pairs the right neighbour's chiffre4g with chiffre1d,
                        ' unlike the first two forms, where this row held the triangle above.
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows become "/" and their result boxes are disabled, as in the other two
                ' forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' This is reached only when no attempt snapped and none was refused. That happens with no
        ' odd triangle near enough, or with a release too close to socle1. triangle24_6 then
        ' returns to triangle24_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_6.Top = triangle24_1.Top
            triangle24_6.Left = triangle24_1.Left
        End If

        ' At most one trg flag can be 1, since each later attempt runs only when the earlier ones
        ' failed. So each accepted release adds exactly one to compteurtriangle, and the new total
        ' is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
