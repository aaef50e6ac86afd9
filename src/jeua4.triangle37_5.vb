' Decides, when the mouse is released over the draggable piece triangle37_5, whether it may lock
' next to a piece already placed in Panel1, and if it locks, opens a calculseul form with the sums
' built from the touching sides. Three anchoring passes are tried in order: beside an anchor on
' its right side, beside an anchor on its left side, then above an anchor, and each later pass
' runs only when the earlier ones did not lock. Each pass snaps the piece with a 10-pixel
' tolerance, looks for further neighbours at exact offsets, rejects the drop if the spot is
' already taken, then fills the form rows. Everything is passed through class-level fields shared
' with couleur_triangle and chiffrage: couleur1 or chiffre must be set before those calls, and
' couleur, chiffred, chiffreg or chiffreh are read right after them. A rejected drop sends the
' piece back to triangle37_2's position, and a locked drop increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle37_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_5.MouseUpEvent
        ' The right button hides this piece and brings triangle37_6 to the front instead. The
        ' placement checks below do not run for this piece afterwards.
        If e.button = 2 Then
            triangle37_5.Visible = False
            triangle37_6.Visible = True
            triangle37_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; other buttons apart from the right one still run
        ' the placement checks and leave the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags go back to 0 on every release. trg1, trg2 and trg3 record that the piece
        ' locked in pass 1, 2 or 3; trd and trh record that a second or third neighbour matched in
        ' that pass. The form code further down picks its rows from these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece's g, d and b sides. In each form row one of them is paired
        ' with the value read from the neighbour touching the opposite side, for example chiffre2d
        ' from the anchor's d side with chiffre1g.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 7
        ' Pass 1 checks names triangle1_2 through triangle61_6, with the second index only 2, 4 or
        ' 6, because b starts at 2 and steps by 2 while b <= 6. That gives 61 × 3 = 183 names, and
        ' each one is compared against every control in Panel1.
        a = 1
        Do While a <= 61
            b = 2
            Do While b <= 6
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & (CStr(a)) & "_" & (CStr(b))
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which this handler does to a piece when it
                        ' locks, and its Top must lie above socle1.Top minus one triangle1_1
                        ' height.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d"; the length 12 only caps the tail.
                            ' The test below reads couleur straight after couleur_triangle, so
                            ' that call has to run after couleur1 is set.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 pixels on both axes of the spot 30
                            ' pixels to the right of the anchor. Example: an anchor at Left 100,
                            ' Top 200 and a drop at Left 137, Top 195 give 137 - 130 = 7 and 195 -
                            ' 200 = -5, both within ±10, so the piece snaps to Left 130, Top 200.
                            If triangle37_5.Top - ctrl.Top <= 10 And triangle37_5.Top - ctrl.Top >= -10 And triangle37_5.Left - (ctrl.Left + 30) <= 10 And triangle37_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side must have couleur 3 or 4. Any other value
                                ' rejects the drop at once, without scanning the remaining names.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"

                                    ' chiffrage works from chiffre and its result is read from
                                    ' chiffred, so chiffre must be assigned first. The value
                                    ' becomes the anchor's operand in form row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle37_5.Top = ctrl.Top
                                    triangle37_5.Left = ctrl.Left + 30
                                    ' Disabling the piece lets the later scans in this handler
                                    ' treat it as placed. The reject paths further down set it
                                    ' back to enabled.
                                    triangle37_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The drop is rejected: the piece goes back to triangle37_2's
                                    ' position and the handler stops, so no form opens and the
                                    ' counter is not changed.
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    Exit Sub

                                End If
                            Else

                            End If

                        End If

                    End If

                Next
                b = b + 2
            Loop
            a = a + 1
        Loop

        ' After the lock, a second neighbour is searched for exactly 30 pixels to the right of the
        ' piece's new position. The match needs exact equality with no tolerance, because the snap
        ' has just set exact coordinates.
        If trg1 = 1 Then


            c = 1
            Do While c <= 61
                d = 2
                Do While d <= 6
                    triangle2 = "triangle" & (CStr(c)) & "_" & (CStr(d))
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' Builds the neighbour's g-side key, for example "coul12_4g", and
                                ' lets couleur_triangle set couleur from it.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()

                                If triangle37_5.Left + 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                    ' The neighbour's g side must have couleur 2 or 4. Otherwise
                                    ' the piece is sent back and re-enabled, because the snap
                                    ' disabled it, and the handler exits with no form.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()

                                        ' chiffre3g becomes the neighbour's operand in row 2,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        triangle37_5.Enabled = True
                                        Exit Sub
                                    End If
                                Else

                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop

        End If
        ' A third neighbour is searched for exactly 53 pixels below at the same Left. Its h side
        ' must have couleur 1 or 4, and its value goes to chiffre4h for row 3, paired with
        ' chiffre1b.
        If trg1 = 1 Then
            f = 1
            Do While f <= 61
                g = 2
                Do While g <= 6
                    triangle3 = "triangle" & (CStr(f)) & "_" & (CStr(g))
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()

                                ' Both coordinates must match exactly; a piece 52 or 54 pixels
                                ' below is ignored here rather than rejected.
                                If triangle37_5.Top + 53 = ctrl3.Top And triangle37_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        triangle37_5.Enabled = True
                                        Exit Sub
                                    End If
                                Else

                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop

        End If
        ' The overlap check runs whether or not pass 1 locked. It scans names whose second index
        ' is odd (1, 3, 5) because i starts at 1 and steps by 2, so triangle37_5 itself is among
        ' them and is excluded by name. A disabled piece at exactly the same Top and Left means
        ' the spot is taken: the piece goes back and the handler exits before any form opens.
        h = 1
        Do While h <= 61
            i = 1

            Do While i <= 5
                triangle4 = "triangle" & (CStr(h)) & "_" & (CStr(i))
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                ' Enabled is set on both sides of the move, so the piece always
                                ' leaves this path enabled and can be dragged again.
                                triangle37_5.Enabled = True
                                triangle37_5.Top = triangle37_2.Top
                                triangle37_5.Left = triangle37_2.Left
                                triangle37_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop

        ' Each locked drop opens a new calculseul form and fills it after Show. Row 1 is always
        ' filled; rows 2 and 3 are filled only when their neighbour flags are set.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves row 1's operands and sign as the form created them.
            If operation = 1 Then

                calcul.chiffre1.Text = CStr(chiffre2d)
                calcul.chiffre2.Text = CStr(chiffre1g)
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" and ":" the larger value comes first. Equal values take the Else branch
                ' and put chiffre1g first. Example: chiffre2d 3 and chiffre1g 4 give "4", then
                ' "3".
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else

                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds Rnd from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 falls in
                ' [1, 3) and Int yields 1 or 2. This picks which operand is shown first for the
                ' product.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then

                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else

                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else

                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs chiffre3g with chiffre1d and follows the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre3.Text = CStr(chiffre3g)
                    calcul.chiffre4.Text = CStr(chiffre1d)
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else

                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else

                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else

                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs chiffre4h with chiffre1b and follows the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre5.Text = CStr(chiffre4h)
                    calcul.chiffre6.Text = CStr(chiffre1b)
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)
                    Else

                        calcul.chiffre5.Text = CStr(chiffre1b)
                        calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)
                    Else

                        calcul.chiffre5.Text = CStr(chiffre1b)
                        calcul.chiffre6.Text = CStr(chiffre4h)

                    End If
                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)

                    Else

                        calcul.chiffre5.Text = CStr(chiffre1b)
                        calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul.signe3.Text = ":"

                End If

            End If
            ' An unused row shows "/" in its operands and result, and its result box is disabled
            ' so it cannot be filled in.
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
            ' The total is disabled only when both extra rows are unused, so a sum with a single
            ' row has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of the filled rows are prefixed with
            ' nombrechiffre followed by " x"; for example, nombrechiffre "3" gives "3 x". Labels
            ' of unused rows are left as they are.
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

        ' Pass 2 runs only when pass 1 did not lock. It places the piece on the left of an anchor,
        ' at ctrl.Left - 30, and tests the anchor's g side. Example: an anchor at Left 100, Top
        ' 200 and a drop at Left 75, Top 206 give 75 - 70 = 5 and 6, so the piece snaps to Left
        ' 70, Top 200.
        If trg1 = 0 Then

            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & (CStr(a)) & "_" & (CStr(b))
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                ' Same key building as pass 1, with the g suffix, for example
                                ' "coul12_4g".
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()

                                If triangle37_5.Top - ctrl.Top <= 10 And triangle37_5.Top - ctrl.Top >= -10 And triangle37_5.Left - (ctrl.Left - 30) <= 10 And triangle37_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's g side must have couleur 2 or 4. Any other
                                    ' value sends the piece back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"

                                        chiffrage()
                                        ' chiffre2g becomes the anchor's operand in row 1 of this
                                        ' pass, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle37_5.Top = ctrl.Top
                                        triangle37_5.Left = ctrl.Left - 30
                                        triangle37_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; this handler never
                                        ' reads it.
                                        gauche = 1


                                    Else

                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        Exit Sub

                                    End If
                                Else

                                End If


                            End If

                        End If

                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop


            ' The second neighbour must sit exactly 30 pixels to the left with couleur 3 or 4 on
            ' its d side. Its value goes to chiffre3d for row 2, paired with chiffre1g.
            If trg2 = 1 Then


                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & (CStr(c)) & "_" & (CStr(d))
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()

                                    ' Exact coordinates are needed here too; the piece was just
                                    ' snapped, so any offset other than exactly 30 means there is
                                    ' no neighbour.
                                    If triangle37_5.Left - 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    Else

                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop

            End If
            ' Same check below the piece as in pass 1: exactly 53 pixels lower, h side with
            ' couleur 1 or 4, value into chiffre4h.
            If trg2 = 1 Then
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & (CStr(f)) & "_" & (CStr(g))
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()

                                    If triangle37_5.Top + 53 = ctrl3.Top And triangle37_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    Else

                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop

            End If
            ' Same overlap check as in pass 1, repeated after this pass's neighbour search and
            ' before its form opens.
            h = 1
            Do While h <= 61
                i = 1

                Do While i <= 5
                    triangle4 = "triangle" & (CStr(h)) & "_" & (CStr(i))
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                    triangle37_5.Enabled = True
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    triangle37_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' The pass 2 form pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g in
            ' row 2 and chiffre4h with chiffre1b in row 3.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then

                    calcul2.chiffre1.Text = CStr(chiffre2g)
                    calcul2.chiffre2.Text = CStr(chiffre1d)
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger value first for "-"; equal values put chiffre1d first.
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else

                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Gives 1 or 2, chosen afresh for each row, so the operand order can differ
                    ' between rows of the same form.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else

                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else

                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul2.chiffre3.Text = CStr(chiffre3d)
                        calcul2.chiffre4.Text = CStr(chiffre1g)
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)
                        Else

                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)
                        Else

                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)
                        Else

                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul2.chiffre5.Text = CStr(chiffre4h)
                        calcul2.chiffre6.Text = CStr(chiffre1b)
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = CStr(chiffre4h)
                            calcul2.chiffre6.Text = CStr(chiffre1b)
                        Else

                            calcul2.chiffre5.Text = CStr(chiffre1b)
                            calcul2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul2.chiffre5.Text = CStr(chiffre4h)
                            calcul2.chiffre6.Text = CStr(chiffre1b)
                        Else

                            calcul2.chiffre5.Text = CStr(chiffre1b)
                            calcul2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = CStr(chiffre4h)
                            calcul2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul2.chiffre5.Text = CStr(chiffre1b)
                            calcul2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul2.signe3.Text = ":"

                    End If

                End If
                ' Same "/" marking and disabling of unused rows and the total as in pass 1.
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
                ' Same prefixing of m labels as in pass 1, applied only to the rows filled in this
                ' form.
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
        ' Pass 3 runs only when neither earlier pass locked, and places the piece above an anchor.
        ' The test is Top - ctrl.Top + 53 within ±10 and Left within ±10. Example: an anchor at
        ' Top 300, Left 100 and a drop at Top 250, Left 104 give 250 - 300 + 53 = 3 and 4, so the
        ' piece snaps to Top 247, Left 100.
        If trg1 = 0 And trg2 = 0 Then

            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & (CStr(a)) & "_" & (CStr(b))
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()
                                If triangle37_5.Top - ctrl.Top + 53 <= 10 And triangle37_5.Top - ctrl.Top + 53 >= -10 And triangle37_5.Left - ctrl.Left <= 10 And triangle37_5.Left - ctrl.Left >= -10 Then


                                    ' The anchor's h side must have couleur 1 or 4, and its value
                                    ' goes to chiffre2h for row 1, paired with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snapped Top is the anchor's Top minus the same
                                        ' 53-pixel offset used in the test, so the test and the
                                        ' snap agree.
                                        triangle37_5.Top = ctrl.Top - 53
                                        triangle37_5.Left = ctrl.Left
                                        triangle37_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        Exit Sub

                                    End If
                                Else

                                End If


                            End If

                        End If

                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            ' After the lock, neighbours are searched for exactly 30 pixels to the left (d side,
            ' couleur 3 or 4, into chiffre3d) and then exactly 30 pixels to the right (g side,
            ' couleur 2 or 4, into chiffre3g).
            If trg3 = 1 Then


                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & (CStr(c)) & "_" & (CStr(d))
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()

                                    ' A failed side colour on either horizontal neighbour
                                    ' re-enables the piece, sends it back and ends the handler, as
                                    ' in the other passes.
                                    If triangle37_5.Left - 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    Else

                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop

            End If
            If trg3 = 1 Then
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & (CStr(f)) & "_" & (CStr(g))
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()

                                    ' A match on the right sets trd3 just as the left-hand match
                                    ' does.
                                    If triangle37_5.Left + 30 = ctrl3.Left And triangle37_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    Else

                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop

            End If
            ' Same overlap check as in the other passes; it must run after the neighbour searches
            ' and before the form opens.
            h = 1
            Do While h <= 61
                i = 1

                Do While i <= 5
                    triangle4 = "triangle" & (CStr(h)) & "_" & (CStr(i))
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                    triangle37_5.Enabled = True
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    triangle37_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' The pass 3 form pairs chiffre2h with chiffre1b in row 1 and chiffre3d with chiffre1g
            ' in row 2, using the same sign and ordering rules.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then

                    calcul3.chiffre1.Text = CStr(chiffre2h)
                    calcul3.chiffre2.Text = CStr(chiffre1b)
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger value first for "-"; equal values put chiffre1b first.
                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = CStr(chiffre2h)
                        calcul3.chiffre2.Text = CStr(chiffre1b)
                    Else

                        calcul3.chiffre1.Text = CStr(chiffre1b)
                        calcul3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul3.chiffre1.Text = CStr(chiffre2h)
                        calcul3.chiffre2.Text = CStr(chiffre1b)
                    Else

                        calcul3.chiffre1.Text = CStr(chiffre1b)
                        calcul3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = CStr(chiffre2h)
                        calcul3.chiffre2.Text = CStr(chiffre1b)
                    Else

                        calcul3.chiffre1.Text = CStr(chiffre1b)
                        calcul3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' Row 2 is filled only when trd3 was set by one of the two horizontal neighbour
                ' searches.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre3.Text = CStr(chiffre3d)
                        calcul3.chiffre4.Text = CStr(chiffre1g)
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = CStr(chiffre3d)
                            calcul3.chiffre4.Text = CStr(chiffre1g)
                        Else

                            calcul3.chiffre3.Text = CStr(chiffre1g)
                            calcul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul3.chiffre3.Text = CStr(chiffre3d)
                            calcul3.chiffre4.Text = CStr(chiffre1g)
                        Else

                            calcul3.chiffre3.Text = CStr(chiffre1g)
                            calcul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = CStr(chiffre3d)
                            calcul3.chiffre4.Text = CStr(chiffre1g)
                        Else

                            calcul3.chiffre3.Text = CStr(chiffre1g)
                            calcul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre5.Text = CStr(chiffre4h)
                        calcul3.chiffre6.Text = CStr(chiffre1b)
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = CStr(chiffre4h)
                            calcul3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul3.chiffre5.Text = CStr(chiffre1b)
                            calcul3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul3.chiffre5.Text = CStr(chiffre4h)
                            calcul3.chiffre6.Text = CStr(chiffre1b)
                        Else

                            calcul3.chiffre5.Text = CStr(chiffre1b)
                            calcul3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = CStr(chiffre4h)
                            calcul3.chiffre6.Text = CStr(chiffre1b)
                        Else

                            calcul3.chiffre5.Text = CStr(chiffre1b)
                            calcul3.chiffre6.Text = CStr(chiffre4h)

                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If

                ' Same "/" marking of unused rows and the total as in the earlier passes.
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
                ' Same m-label prefixing as in the earlier passes, limited to the filled rows.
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

        ' Because the passes are mutually exclusive, at most one of the trg flags is 1, so the
        ' counter goes up by exactly one per locked drop. compteur.Text receives the number
        ' through implicit conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No pass locked, so the piece returns to triangle37_2's position. It was never disabled
        ' on this path and stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_5.Top = triangle37_2.Top
            triangle37_5.Left = triangle37_2.Left
        End If
    End Sub

End Class
