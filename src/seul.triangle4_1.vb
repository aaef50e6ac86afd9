' Handles the release of the draggable piece triangle4_1 on the seul form. A right click swaps it
' for triangle4_2. A release with any other button tries up to three ways of anchoring it to a
' disabled piece: that piece to its left, to its right, or below it. The attempts run in that
' order, and each one runs only if the earlier ones found no anchor. Each candidate's couleur is
' read through couleur_triangle and its number through chiffrage. These work with the form fields
' couleur1, couleur, chiffre, chiffreg, chiffred and chiffreh, so each key must be assigned before
' its call. A wrong couleur, or an exact overlap with another placed piece, sends triangle4_1 back
' to triangle4_2's position and leaves the handler at once. A successful anchor opens a calculseul
' window with up to three operations, each pairing a neighbour's number with one of triangle4_1's
' own numbers (1, 6, 8), and then increases the placement counter.
Partial Public Class seul
    Inherits Form

    Private Sub triangle4_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_1.MouseUpEvent
        ' The right button shows triangle4_2 in place of triangle4_1, and the placement checks below
        ' do not run for triangle4_1.
        If e.button = 2 Then
            triangle4_1.Visible = False
            triangle4_2.Visible = True
            triangle4_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 still falls
        ' through to the placement checks below, but it leaves _mouseDown unchanged.
        If e.button = 1 Then
            Me._mouseDown = False
        End If
        ' The nine flags are reset on every release, because every later branch tests them for 0
        ' or 1. The digit names the attempt (1 = anchor on the left, 2 = anchor on the right, 3 =
        ' anchor below). trg marks the anchor, while trd and trh mark further neighbours matched
        ' after snapping.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle4_1's own numbers. Each matched neighbour's number is later paired
        ' with one of them in a calculseul row: chiffre1g with the piece on the left, chiffre1d
        ' with the piece on the right, and chiffre1b with the piece below.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 8

        ' Attempt 1 covers every name from triangle1_2 to triangle61_6 whose second index is even.
        ' Each name is found by walking all of Panel1.Controls, so a name with no matching control
        ' is simply skipped. The loop does not stop after a match, so later controls are still
        ' examined.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed, and an anchor must also sit above
                        ' socle1 by more than one triangle1_1 height. For example, with socle1.Top
                        ' = 400 and a height of 50, ctrl.Top must be below 350.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters "triangle" and keeps
                            ' the index part. So "triangle37_4" gives "37_4", and couleur1 becomes
                            ' "coul37_4d". A length of 12 simply takes whatever remains.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every qualifying disabled piece, not
                            ' only the one near the drop. couleur is read only inside the distance
                            ' test that follows.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the spot 30
                            ' pixels right of ctrl at the same Top. For example, ctrl at (Left
                            ' 100, Top 200) and a drop at (135, 195) give differences of 5 and -5,
                            ' so the piece snaps to (130, 200).
                            If triangle4_1.Top - ctrl.Top <= 10 And triangle4_1.Top - ctrl.Top >= -10 And triangle4_1.Left - (ctrl.Left + 30) <= 10 And triangle4_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only couleur 3 or 4 is accepted. Any other value
                                ' rejects the placement entirely, even if another candidate
                                ' further on might have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same key as couleur_triangle, and the
                                    ' number it yields for this side is read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to the exact spot, so the neighbour
                                    ' passes below can compare positions with exact equality
                                    ' instead of a tolerance.
                                    triangle4_1.Top = ctrl.Top
                                    triangle4_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle4_1 as placed, which is the state
                                    ' every scan tests on other pieces. It also has to be undone
                                    ' whenever a later check rejects the placement.
                                    triangle4_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece returns to triangle4_2's position and
                                    ' the handler ends there. No calculation window opens and the
                                    ' counter is unchanged.
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This runs only after an anchor was found on the left. It looks for a second disabled
        ' piece exactly one step (30 pixels) to the right at the same Top, with no height limit
        ' against socle1.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" key is read here because this neighbour touches
                                ' triangle4_1 from the right. On this side couleur 2 or 4 is
                                ' accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle4_1.Left + 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' The neighbour's number is kept in chiffre3g and later
                                        ' paired with chiffre1d in the second calculseul row.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the anchor rejection above, this one also
                                        ' re-enables triangle4_1, because the piece was disabled
                                        ' when it snapped.
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        triangle4_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a disabled piece exactly 53 pixels below triangle4_1 at the same Left.
        ' Its "h" key is checked, and only couleur 1 or 4 is accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle4_1.Top + 53 = ctrl3.Top And triangle4_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's number goes into chiffre4h and is
                                        ' paired with chiffre1b in the third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        triangle4_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check covers pieces whose second index is odd (1, 3, 5). It runs even when
        ' trg1 is 0, in which case it compares the raw drop position. An exact overlap with a
        ' placed piece sends triangle4_1 home.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle4_1 is excluded by name because its own name is in the
                            ' scanned range. It may also be disabled by now, so without this test
                            ' it would always match itself.
                            If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And ctrl4.Name <> "triangle4_1" Then
                                triangle4_1.Enabled = True
                                triangle4_1.Top = triangle4_2.Top
                                triangle4_1.Left = triangle4_2.Left
                                triangle4_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' From here triangle4_1 keeps its snapped, disabled position, and a new calculseul window
        ' is filled with the pairs found in attempt 1.
        If trg1 = 1 Then
            ' si le triangle trouvé est celui de gauche
            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 is started and valide is set to "1" each time a window opens in any of the
            ' three attempts.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 for "+", 2 for "-", 3 for "x", 4 for ":". Any other
            ' value leaves the first row's numbers and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first, so the displayed
                ' difference is never negative. For example, chiffre2d = 3 and chiffre1g = 1 gives
                ' "3 - 1". When the two are equal, chiffre1g goes first.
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
                ' Rnd returns a value in [0, 1), so this gives 1 or 2 and picks the operand order
                ' at random. For example, Rnd = 0.73 gives Int(2.46) = 2, which puts chiffre1g
                ' first.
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
                ' Division also puts the operand that compares greater first, in the same way as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's chiffre3g with chiffre1d, using the same
            ' ordering rules as the first row.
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

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b.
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

            ' A row with no neighbour shows "/" in every box, and its result box is disabled so no
            ' answer can be typed into it.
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

            ' If only the first row is filled, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels show nombrechiffre followed by " x". m1 and
            ' m2 are always set, while m3 to m6 are set only for rows that were filled.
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


        ' Attempt 2 runs only when no left anchor was found. It mirrors attempt 1 with the anchor
        ' on triangle4_1's right, so the drop must be near ctrl.Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, ctrl at (Left 200, Top 100) and a drop at (165,
                                ' 108) give differences of -5 and 8, both inside ±10, so the piece
                                ' snaps to (170, 100).
                                If triangle4_1.Top - ctrl.Top <= 10 And triangle4_1.Top - ctrl.Top >= -10 And triangle4_1.Left - (ctrl.Left - 30) <= 10 And triangle4_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's "g" key is read because the anchor touches
                                    ' triangle4_1's right side, and only couleur 2 or 4 is
                                    ' accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_1.Top = ctrl.Top
                                        triangle4_1.Left = ctrl.Left - 30
                                        triangle4_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch.
                                        gauche = 1
                                    Else
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a right anchor, this looks for a disabled piece exactly 30 pixels to the left.
            ' Its "d" key is checked, and only couleur 3 or 4 is accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_1.Left - 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' This neighbour's number goes into chiffre3d and is
                                            ' paired with chiffre1g in the second row.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check is the same as in attempt 1: exactly 53 pixels below, "h"
            ' key, couleur 1 or 4. It reuses chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle4_1.Top + 53 = ctrl3.Top And triangle4_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the exact-overlap check for attempt 2's position, whether or not a
            ' right anchor was found.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And ctrl4.Name <> "triangle4_1" Then
                                    triangle4_1.Enabled = True
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    triangle4_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window for attempt 2 mirrors attempt 1, with the side numbers swapped.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The first row pairs the right anchor's chiffre2g with chiffre1d (6), using the
                ' same sign and ordering rules as before.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' The second row pairs the left neighbour's chiffre3d with chiffre1g (1).
                If trd2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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


                ' The third row pairs the lower neighbour's chiffre4h with chiffre1b (8).
                If trh2 = 1 Then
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

                ' Rows with no neighbour are blanked with "/" and their result boxes disabled,
                ' exactly as in attempt 1.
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

                ' The multiplier labels follow the same rule as in attempt 1, keyed on trd2 and
                ' trh2.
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

        ' Attempt 3 runs only when neither side anchor was found. Here the anchor sits below
        ' triangle4_1 and is matched on its "h" key with couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The drop must sit about 53 pixels above ctrl. For example,
                                ' ctrl.Top = 300 and a drop Top of 250 give 250 - 300 + 53 = 3, so
                                ' the piece snaps to Top 247 and ctrl.Left.
                                If triangle4_1.Top - ctrl.Top + 53 <= 10 And triangle4_1.Top - ctrl.Top + 53 >= -10 And triangle4_1.Left - ctrl.Left <= 10 And triangle4_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle4_1.Top = ctrl.Top - 53
                                        triangle4_1.Left = ctrl.Left
                                        triangle4_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a lower anchor, this looks for a disabled piece exactly 30 pixels to the left.
            ' Its "d" key is checked, couleur 3 or 4 is accepted, and its number is stored in
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_1.Left - 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A piece exactly 30 pixels to the right is checked on its "g" key with couleur 2 or
            ' 4. On a match it stores chiffre3g and sets the same flag trd3 as the left-side
            ' match.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_1.Left + 30 = ctrl3.Left And triangle4_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the exact-overlap check for attempt 3's position, with the same effect as in
            ' the earlier attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And ctrl4.Name <> "triangle4_1" Then
                                    triangle4_1.Enabled = True
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    triangle4_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for attempt 3 uses the lower anchor as its first pair.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The first row pairs the lower anchor's chiffre2h with chiffre1b (8).
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' When trd3 is set, the second row is built from chiffre3d and chiffre1g,
                ' whichever side set the flag.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' This row mirrors the third row of the earlier attempts and is keyed on trh3.
                If trh3 = 1 Then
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

                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                ' In this branch trh3 keeps the 0 set at the start of the handler, so the third
                ' row is always shown as "/" with its result box disabled.
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                ' This branch leaves the total box enabled whenever trd3 was set by a neighbour on
                ' either side.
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

        ' No attempt found an anchor, so triangle4_1 goes back to triangle4_2's position. It was
        ' never disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_1.Top = triangle4_2.Top
            triangle4_1.Left = triangle4_2.Left
        End If

        ' Every successful placement increases compteurtriangle by one, and compteur shows the new
        ' count. Rejections leave through Exit Sub earlier and never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
