' Handles a mouse release on triangle25_3, a control on a board of triangle controls in Panel1. It
' tries to snap the control next to a triangle that is already placed (disabled), then opens a
' calculseul form filled with number pairs. Three placements are tried in order: to the right of a
' target (trg1), to its left (trg2), then above it (trg3). Each later placement runs only if the
' earlier ones did not snap. After a snap, further scans check the other sides for matching
' neighbours and read their numbers through chiffrage. A colour mismatch or an occupied spot sends
' the control back to triangle25_2's position; an accepted drop increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The flags trg*, trd* and trh*, the chiffre* numbers, couleur and operation are not declared
    ''' here. They keep their values between calls and are shared with couleur_triangle and
    ''' chiffrage.
    ''' </summary>
    Private Sub triangle25_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_3.MouseUpEvent
        ' The right button (2) swaps this control for triangle25_4 and returns at once, so none of
        ' the placement logic runs.
        If e.button = 2 Then
            triangle25_3.Visible = False
            triangle25_4.Visible = True
            triangle25_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. The placement logic below runs for every button
        ' except the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags must be cleared on every call. Every later branch tests them, and a 1 left
        ' over from an earlier drop would pick the wrong branch or fill rows that have no
        ' neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this triangle's own operands in the calculseul rows. chiffre1g is paired with
        ' a neighbour's "d" number, chiffre1d with a "g" number and chiffre1b with an "h" number.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 4

        ' First placement. It builds the even-suffix names triangle1_2 to triangle61_6 (183 names)
        ' and compares each one with every control in Panel1. Only disabled controls whose Top is
        ' above socle1's top minus one triangle height count as targets.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_4" gives couleur1 = "coul12_4d"; the length of 12 takes
                            ' the rest of the name. couleur1 is set before couleur_triangle is
                            ' called, and couleur is tested afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test: triangle25_3 must be within 10 pixels, inclusive, of the
                            ' point 30 pixels right of the target, on both axes. Example: target
                            ' at Top 100, Left 200 and a drop at Top 105, Left 236 give
                            ' differences 5 and 6, so the control snaps to Top 100, Left 230.
                            If (triangle25_3.Top - ctrl.Top <= 10 And triangle25_3.Top - ctrl.Top >= -10) And (triangle25_3.Left - (ctrl.Left + 30) <= 10 And triangle25_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 1 or 4 accepts a neighbour on this side. Any other
                                ' value rejects the drop before a flag is set, so the counter is
                                ' not changed.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set before chiffrage is called, and chiffred is
                                    ' read afterwards as the target's number for row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact offsets set here (same Top, Left + 30) let the
                                    ' neighbour scans below use exact equality instead of a
                                    ' tolerance.
                                    triangle25_3.Top = ctrl.Top
                                    triangle25_3.Left = ctrl.Left + 30
                                    ' Every scan treats a disabled control as placed, so disabling
                                    ' marks triangle25_3 as placed. The overlap scan therefore has
                                    ' to exclude its own name.
                                    triangle25_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After the snap, look for a placed even-suffix triangle exactly 30 pixels further right
        ' at the same Top. Unlike the first scan, there is no socle1 height check here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle25_3.Left + 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                    ' A right neighbour's "g" side needs couleur 2 or 4. Otherwise
                                    ' the whole drop is undone, and Enabled is set back to True
                                    ' because the snap disabled the control.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        triangle25_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a placed triangle directly below: exactly 53 pixels lower at the same Left. Its
        ' "h" number feeds row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle25_3.Top + 53 = ctrl3.Top And triangle25_3.Left = ctrl3.Left Then

                                    ' The lower neighbour needs couleur 3 or 4; any other value
                                    ' undoes the drop just as a bad right neighbour does.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        triangle25_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against the odd-suffix names (1, 3, 5). If any other disabled control is
        ' at exactly this position, the spot is taken and the drop is undone. This check runs even
        ' when trg1 is 0, and then it compares the unsnapped position.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips triangle25_3 itself. It belongs to this
                            ' odd-suffix set and is disabled after a snap, so without the test it
                            ' would always match its own position.
                            If (triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle25_3" Then
                                triangle25_3.Enabled = True
                                triangle25_3.Top = triangle25_2.Top
                                triangle25_3.Left = triangle25_2.Left
                                triangle25_3.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The result form is built only for a successful right-side placement. Row 1 always pairs
        ' chiffre2d with chiffre1g; rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then

            Dim res As New calculseul

            ' Show opens the form without blocking, so the labels below are filled after it is
            ' already on screen. Each accepted drop creates a new form.
            res.Show()

            ' operation picks the row's sign. 1 adds in fixed order, 2 subtracts and 4 divides
            ' with the larger number first, and 3 multiplies in random order.
            If operation = 1 Then

                res.chiffre1.Text = chiffre2d

                res.chiffre2.Text = chiffre1g
                res.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first. Example: chiffre2d 3 and chiffre1g 9 fail 3 > 9,
                ' so the row reads 9 - 3. Equal values take the Else branch, which gives the same
                ' numbers either way.
                If chiffre2d > chiffre1g Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g

                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance. Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    res.chiffre1.Text = chiffre2d

                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g

                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g

                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same sign and
            ' ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    res.chiffre3.Text = chiffre3g

                    res.chiffre4.Text = chiffre1d
                    res.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d

                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        res.chiffre3.Text = chiffre3g

                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d

                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = ":"

                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    res.chiffre5.Text = chiffre4h

                    res.chiffre6.Text = chiffre1b
                    res.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                    Else
                        res.chiffre5.Text = chiffre1b

                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        res.chiffre5.Text = chiffre4h

                        res.chiffre6.Text = chiffre1b
                    Else
                        res.chiffre5.Text = chiffre1b

                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                    Else
                        res.chiffre5.Text = chiffre1b
                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = ":"


                End If
            End If
            ' A row with no neighbour shows "/" in both operands and its result box is disabled.
            If trd1 = 0 Then
                res.chiffre3.Text = "/"
                res.chiffre4.Text = "/"
                res.resultat2.Text = "/"
                res.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                res.chiffre5.Text = "/"
                res.chiffre6.Text = "/"
                res.resultat3.Text = "/"
                res.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. If either neighbour
            ' exists, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                res.total.Text = "/"
                res.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's multiplier labels show nombrechiffre
            ' followed by " x". Rows 2 and 3 get them only when their neighbour exists.
            If chiffremultiple = 1 Then
                res.m1.Text = nombrechiffre & " x"
                res.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    res.m3.Text = nombrechiffre & " x"
                    res.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    res.m5.Text = nombrechiffre & " x"
                    res.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only when no right-side snap happened. triangle25_3 goes 30
        ' pixels left of a target, and the target's "g" side (couleur 2 or 4) pairs with
        ' chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a target at Left 200 gives a point at 170. A drop at
                                ' Left 165 differs by -5, which is inside the -10 to 10 window, so
                                ' the control snaps to Left 170.
                                If (triangle25_3.Top - ctrl.Top <= 10 And triangle25_3.Top - ctrl.Top >= -10) And (triangle25_3.Left - (ctrl.Left - 30) <= 10 And triangle25_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_3.Top = ctrl.Top
                                        triangle25_3.Left = ctrl.Left - 30
                                        triangle25_3.Enabled = False
                                        trg2 = 1

                                        ' gauche is set only here and is not read in this method.
                                        gauche = 1
                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a placed triangle exactly 30 pixels further left at the same Top. Its "d"
            ' side needs couleur 1 or 4 and gives chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_3.Left - 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower neighbour test is the same as in the first placement: 53 pixels below,
            ' couleur 3 or 4, feeding chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle25_3.Top + 53 = ctrl3.Top And triangle25_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as in the first placement, applied to the position this
            ' placement left.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle25_3" Then
                                    triangle25_3.Enabled = True

                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    triangle25_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Result form for the left-side placement. Row 1 is chiffre2g with chiffre1d, row 2 is
            ' chiffre3d with chiffre1g, and row 3 is chiffre4h with chiffre1b, with the same
            ' operation rules.
            If trg2 = 1 Then
                Dim res As New calculseul
                res.Show()

                If operation = 1 Then

                    res.chiffre1.Text = chiffre2g

                    res.chiffre2.Text = chiffre1d
                    res.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d

                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        res.chiffre1.Text = chiffre2g

                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d

                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d

                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = ":"

                End If

                ' Row 2 is filled only when a left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then

                        res.chiffre3.Text = chiffre3d

                        res.chiffre4.Text = chiffre1g
                        res.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g

                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            res.chiffre3.Text = chiffre3d

                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g

                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = ":"

                    End If
                End If
                ' Row 3 is filled only when a lower neighbour matched.
                If trh2 = 1 Then

                    If operation = 1 Then

                        res.chiffre5.Text = chiffre4h

                        res.chiffre6.Text = chiffre1b
                        res.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b

                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            res.chiffre5.Text = chiffre4h

                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b

                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = ":"


                    End If
                End If
                ' Missing rows get "/" and disabled result boxes, exactly as in the first
                ' placement.
                If trd2 = 0 Then
                    res.chiffre3.Text = "/"
                    res.chiffre4.Text = "/"
                    res.resultat2.Text = "/"
                    res.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    res.chiffre5.Text = "/"
                    res.chiffre6.Text = "/"
                    res.resultat3.Text = "/"
                    res.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    res.total.Text = "/"
                    res.total.Enabled = False
                End If
                ' Multiplier labels, following the row presence rules used above.
                If chiffremultiple = 1 Then
                    res.m1.Text = nombrechiffre & " x"
                    res.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        res.m3.Text = nombrechiffre & " x"
                        res.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        res.m5.Text = nombrechiffre & " x"
                        res.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, only when neither side snap happened. triangle25_3 goes 53 pixels above
        ' a target whose "h" side (couleur 3 or 4) pairs with chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target must be about 53 pixels below, within 10 either way.
                                ' Example: a target at Top 300 and a drop at Top 250 give 250 -
                                ' 300 + 53 = 3, so the control snaps to Top 247 at the target's
                                ' Left.
                                If (triangle25_3.Top - ctrl.Top + 53 <= 10 And triangle25_3.Top - ctrl.Top + 53 >= -10) And (triangle25_3.Left - ctrl.Left <= 10 And triangle25_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle25_3.Top = ctrl.Top - 53
                                        triangle25_3.Left = ctrl.Left
                                        triangle25_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the upward snap, a placed triangle exactly 30 pixels to the left with couleur
            ' 1 or 4 gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_3.Left - 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed triangle exactly 30 pixels to the right with couleur 2 or 4 gives chiffre3g
            ' and also sets trd3. trh3 stays 0 throughout this placement.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle25_3.Left + 30 = ctrl3.Left And triangle25_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check again, run against the position taken by the upward snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle25_3" Then
                                    triangle25_3.Enabled = True

                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    triangle25_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Result form for the upward placement. Row 1 is chiffre2h with chiffre1b, and row 2
            ' is chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim res As New calculseul

                res.Show()


                If operation = 1 Then

                    res.chiffre1.Text = chiffre2h

                    res.chiffre2.Text = chiffre1b
                    res.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        res.chiffre1.Text = chiffre2h
                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b

                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        res.chiffre1.Text = chiffre2h

                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b

                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        res.chiffre1.Text = chiffre2h
                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b

                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        res.chiffre3.Text = chiffre3d

                        res.chiffre4.Text = chiffre1g
                        res.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g

                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            res.chiffre3.Text = chiffre3d

                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g

                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then

                        res.chiffre5.Text = chiffre4h

                        res.chiffre6.Text = chiffre1b
                        res.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b

                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            res.chiffre5.Text = chiffre4h

                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b

                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = ":"


                    End If
                End If
                ' Because trh3 stays 0 in this placement, row 3 always ends up as "/" here. total
                ' is disabled only if trd3 is also 0.
                If trd3 = 0 Then
                    res.chiffre3.Text = "/"
                    res.chiffre4.Text = "/"
                    res.resultat2.Text = "/"
                    res.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    res.chiffre5.Text = "/"
                    res.chiffre6.Text = "/"
                    res.resultat3.Text = "/"
                    res.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    res.total.Text = "/"
                    res.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    res.m1.Text = nombrechiffre & " x"
                    res.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        res.m3.Text = nombrechiffre & " x"
                        res.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        res.m5.Text = nombrechiffre & " x"
                        res.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A placement that reaches this point counts as one placed triangle, and compteur shows
        ' the running total. Every rejection exits earlier, so it is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No target was within snapping range in any placement, so the control returns to
        ' triangle25_2's position. Enabled is unchanged because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_3.Top = triangle25_2.Top
            triangle25_3.Left = triangle25_2.Left
        End If
    End Sub

End Class
