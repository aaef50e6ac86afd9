' Handles a mouse release on the draggable tile triangle26_3 over a board of triangle tiles in
' Panel1. It snaps the tile next to a tile already placed, then opens a calculseul form showing
' the arithmetic pairs formed by the sides that touch. Three docking attempts run in turn, each
' only if the earlier ones failed: beside a placed tile on its left, beside one on its right, then
' above one. Each attempt then looks for further contacts, refuses the drop if the tile overlaps a
' placed tile, and fills the form. Tiles are found by rebuilding their names and scanning
' Panel1.Controls, and disabled tiles are treated as placed. Form-level fields carry the state
' between steps: the tr* flags, the chiffre* values read after chiffrage runs, couleur tested
' after couleur_triangle runs, operation, and the running count shown in compteur; any refused
' drop sends the tile back to triangle26_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on triangle26_3, and e.button carries the button code, with 1
    ''' and 2 tested below. Every Exit Sub after a failed check leaves before the counter update at
    ''' the end, so compteur only grows on a drop that passes all checks.
    ''' </summary>
    Private Sub triangle26_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_3.MouseUpEvent

        ' Right button (2) hides this tile and shows triangle26_4 in its place, on top of the
        ' other controls. The rest of the handler does not run.
        If e.button = 2 Then
            triangle26_3.Visible = False
            triangle26_4.Visible = True
            triangle26_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release with any button other than the right
        ' one still runs the docking logic below and leaves _mouseDown untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are shared fields, so they are zeroed on every release; a 1 left over
        ' from an earlier drop would otherwise open the calculation form or fill its rows for a
        ' drop that made no contact. The digit picks the attempt, and within each attempt the g, d
        ' and h flags record the first contact and the two further contacts.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The tile's own three side values are fixed here: 4 on the g side, 8 on the d side and 5
        ' on the b side. Each arithmetic row pairs one of them with the value read from a touching
        ' neighbour.
        chiffre1g = 4
        chiffre1d = 8
        chiffre1b = 5

        ' First attempt: scan the even-numbered tiles triangle1_2 to triangle61_6 for a placed one
        ' that this tile sits just to the right of. The name is rebuilt and Panel1.Controls is
        ' searched in full for each of the 183 names, so the cost grows with both the name range
        ' and the panel's control count.
        a = 1
        Do Until a > 61

            b = 2
            Do Until b > 6
                ' triangle is a shared field rebuilt for each candidate; for example a = 7 and b =
                ' 4 give "triangle7_4", and the Mid calls below depend on this exact prefix.
                triangle = "triangle" & a & "_" & b
                ' Only controls inside Panel1 can match, since the lookup by name walks this
                ' collection alone.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled tiles are candidates, and only those whose Top lies above
                        ' socle1.Top minus the height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". The d suffix names the
                            ' neighbour's side that faces this tile, and couleur_triangle is
                            ' called before couleur is tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 pixels on both axes around the spot 30 to the
                            ' right of the neighbour. Example: a neighbour at Left 100, Top 205
                            ' and a drop at Left 135, Top 200 give 200 - 205 = -5 and 135 - 130 =
                            ' 5, both in range, so the tile snaps to Left 130, Top 205.
                            If triangle26_3.Top - ctrl.Top <= 10 And triangle26_3.Top - ctrl.Top >= -10 And triangle26_3.Left - (ctrl.Left + 30) <= 10 And _
                            triangle26_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' couleur 1 or 4 accepts the contact on this side, and 4 is
                                ' accepted on every side by the checks in this handler. chiffre is
                                ' built the same way as couleur1, and the value read from chiffred
                                ' after chiffrage runs is kept in chiffre2d for the first row of
                                ' the form.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle26_3.Top = ctrl.Top
                                    triangle26_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, in the same way the
                                    ' scans here recognise placed neighbours.
                                    triangle26_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A contact whose colour does not match refuses the drop: the
                                    ' tile goes back to triangle26_2's position and the handler
                                    ' stops, so no later attempt is tried and the counter does not
                                    ' rise. The scan keeps running after a snap, so a second
                                    ' candidate in range can still move or refuse the tile.
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If

                    End If

                Next
                ' Stepping by 2 from 2 limits this scan to the suffixes 2, 4 and 6; the odd
                ' suffixes appear only in the overlap check.
                b = b + 2
            Loop
            a = a + 1
        Loop

        ' Second look, done only after a snap: find a placed even tile exactly 30 to the right at
        ' the same Top, and read its g side, which faces this tile's d side. Exact equality is
        ' used here with no ±10 window, so the neighbour must sit precisely at that offset.
        If trg1 = 1 Then
            c = 1
            Do Until c > 61

                d = 2
                Do Until d > 6
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle26_3.Left + 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A side contact with the wrong colour undoes the snap:
                                        ' the tile returns to triangle26_2's position and is
                                        ' re-enabled, reversing the Enabled = False set when it
                                        ' snapped.
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        triangle26_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop

        End If

        ' Third look: a placed even tile exactly 53 pixels lower at the same Left, whose h side is
        ' read into chiffre4h for the third row. Example: a tile snapped at Top 205 needs the tile
        ' below to have Top 258.
        If trg1 = 1 Then
            f = 1
            Do Until f > 61

                g = 2
                Do Until g > 6
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If triangle26_3.Top + 53 = ctrl3.Top And triangle26_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' As with the side contact, a colour other than 3 or 4
                                        ' refuses the whole drop even though the first contact
                                        ' matched.
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        triangle26_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop

        End If

        ' Overlap check over the odd-numbered tiles, with i taking 1, 3 and 5: if a placed one
        ' sits at exactly this tile's position, the drop is refused and the tile is re-enabled and
        ' sent back. The name test skips triangle26_3 itself, which falls in this range and, once
        ' snapped, is disabled at its own position, so without that test every snapped drop would
        ' be refused.
        h = 1
        Do Until h > 61

            i = 1
            Do Until i > 5
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then
                                triangle26_3.Enabled = True
                                triangle26_3.Top = triangle26_2.Top
                                triangle26_3.Left = triangle26_2.Left
                                triangle26_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop

        ' Only a snapped drop opens a calculseul form. Here the first row always pairs the left
        ' neighbour's value chiffre2d with this tile's chiffre1g.
        If trg1 = 1 Then

            Dim calculs As New calculseul()
            calculs.Show()

            ' operation picks the sign. 1 adds in a fixed order, 2 and 4 put the larger value
            ' first so a subtraction or division never starts with the smaller operand, and 3
            ' multiplies in a random order. Example for operation 2 with chiffre2d = 3: 3 is not
            ' greater than 4, so the row reads 4 - 3.
            If operation = 1 Then
                calculs.chiffre1.Text = chiffre2d
                calculs.chiffre2.Text = chiffre1g
                calculs.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' A tie keeps chiffre1g first, because the test is strictly greater.
                If chiffre2d > chiffre1g Then

                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If

                calculs.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance. A result of 1 keeps the neighbour's value first and 2
                ' swaps the order; Randomize without an argument reseeds from the system timer.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else

                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then

                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = ":"

            End If

            ' The second row is filled only when the side contact was found. It pairs the right
            ' neighbour's g value chiffre3g with this tile's d value chiffre1d (8), using the same
            ' ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then

                    calculs.chiffre3.Text = chiffre3g
                    calculs.chiffre4.Text = chiffre1d
                    calculs.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If

                    calculs.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = ":"

                End If

            End If

            ' The third row pairs the lower tile's h value chiffre4h with this tile's b value
            ' chiffre1b (5).
            If trh1 = 1 Then

                If operation = 1 Then

                    calculs.chiffre5.Text = chiffre4h
                    calculs.chiffre6.Text = chiffre1b
                    calculs.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = ":"

                End If

            End If

            ' A missing second contact shows "/" in its operand and result fields and disables the
            ' result, so only rows with a real contact can be answered.
            If trd1 = 0 Then
                calculs.chiffre3.Text = "/"
                calculs.chiffre4.Text = "/"
                calculs.resultat2.Text = "/"
                calculs.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculs.chiffre5.Text = "/"
                calculs.chiffre6.Text = "/"
                calculs.resultat3.Text = "/"
                calculs.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are missing; with either extra row
            ' present it is left as it is.
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a filled row gets its m label set to
            ' nombrechiffre followed by " x", for example "3 x" when nombrechiffre is 3. The m
            ' labels of rows shown as "/" are not touched.
            If chiffremultiple = 1 Then

                calculs.m1.Text = nombrechiffre & " x"
                calculs.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculs.m3.Text = nombrechiffre & " x"
                    calculs.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculs.m5.Text = nombrechiffre & " x"
                    calculs.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, run only if the first did not snap: the same even-tile scan, this time
        ' for a placed tile that this tile sits just to the left of, reading the neighbour's g
        ' side.
        If trg1 = 0 Then
            a = 1
            Do Until a > 61

                b = 2
                Do Until b > 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is ±10 around the spot 30 to the left of the
                                ' neighbour. Example: a neighbour at Left 100, Top 205 and a drop
                                ' at Left 75, Top 212 give 75 - 70 = 5 and 212 - 205 = 7, so the
                                ' tile snaps to Left 70, Top 205.
                                If triangle26_3.Top - ctrl.Top <= 10 And triangle26_3.Top - ctrl.Top >= -10 And triangle26_3.Left - (ctrl.Left _
                                - 30) <= 10 And _
                                triangle26_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' On this side the neighbour's g value is read, so couleur 2
                                    ' or 4 is accepted, and after the snap the value is kept in
                                    ' chiffre2g.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_3.Top = ctrl.Top
                                        triangle26_3.Left = ctrl.Left - 30
                                        triangle26_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler reads or resets it.
                                        gauche = 1
                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            ' With the neighbour on the right, the side contact is now looked for exactly 30 to
            ' the left, and its d side must give couleur 1 or 4.
            If trg2 = 1 Then
                c = 1
                Do Until c > 61

                    d = 2
                    Do Until d > 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' Left - 30 = ctrl2.Left: the side neighbour must sit exactly
                                    ' 30 pixels to the left at the same Top.
                                    If triangle26_3.Left - 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop

            End If

            ' The lower contact uses the same rule as in the first attempt: the same Left, a Top
            ' exactly 53 greater, and couleur 3 or 4.
            If trg2 = 1 Then
                f = 1
                Do Until f > 61

                    g = 2
                    Do Until g > 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle26_3.Top + 53 = ctrl3.Top And triangle26_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop

            End If

            ' The overlap check is repeated here because the tile may now sit at a new snapped
            ' position; a hit refuses the drop in the same way.
            h = 1
            Do Until h > 61

                i = 1
                Do Until i > 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then
                                    triangle26_3.Enabled = True
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    triangle26_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' Here the first row pairs the right neighbour's g value chiffre2g with this tile's d
            ' value chiffre1d. For example, operation 4 with chiffre2g = 9 reads 9 : 8.
            If trg2 = 1 Then

                Dim calculs As New calculseul()
                calculs.Show()

                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2g
                    calculs.chiffre2.Text = chiffre1d
                    calculs.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If

                    calculs.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else

                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = ":"

                End If

                ' The second row here pairs the left contact's d value chiffre3d with this tile's
                ' g value chiffre1g (4).
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If

                        calculs.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"

                    End If

                End If

                ' The third row has the same form as in the first attempt, using chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                        calculs.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculs.chiffre5.Text = chiffre4h
                            calculs.chiffre6.Text = chiffre1b
                        Else
                            calculs.chiffre5.Text = chiffre1b
                            calculs.chiffre6.Text = chiffre4h
                        End If
                        calculs.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4h
                            calculs.chiffre6.Text = chiffre1b
                        Else
                            calculs.chiffre5.Text = chiffre1b
                            calculs.chiffre6.Text = chiffre4h
                        End If
                        calculs.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculs.chiffre5.Text = chiffre4h
                            calculs.chiffre6.Text = chiffre1b
                        Else
                            calculs.chiffre5.Text = chiffre1b
                            calculs.chiffre6.Text = chiffre4h
                        End If
                        calculs.signe3.Text = ":"

                    End If

                End If

                ' Missing contacts are shown as "/" and disabled exactly as in the first attempt's
                ' form.
                If trd2 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculs.m1.Text = nombrechiffre & " x"
                    calculs.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculs.m3.Text = nombrechiffre & " x"
                        calculs.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculs.m5.Text = nombrechiffre & " x"
                        calculs.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third attempt, run only when neither side attempt snapped: look for a placed even tile
        ' that this tile sits just above, and read its h side.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do Until a > 61

                b = 2
                Do Until b > 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The window is ±10 around the spot 53 above the neighbour, so Top
                                ' - ctrl.Top + 53 must be near 0. Example: a neighbour at Left
                                ' 100, Top 258 and a drop at Left 104, Top 200 give 200 - 258 + 53
                                ' = -5 and 4, both in range, so the tile snaps to Left 100, Top
                                ' 205.
                                If triangle26_3.Top - ctrl.Top + 53 <= 10 And triangle26_3.Top - ctrl.Top + 53 >= -10 And triangle26_3.Left _
                                 - ctrl.Left <= 10 And _
                                triangle26_3.Left - ctrl.Left >= -10 Then

                                    ' couleur 3 or 4 on the neighbour's h side accepts the snap,
                                    ' and the value goes to chiffre2h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle26_3.Top = ctrl.Top - 53
                                        triangle26_3.Left = ctrl.Left
                                        triangle26_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            ' With the tile snapped above, a side contact is looked for exactly 30 to the left at
            ' the same Top, and its d side must give couleur 1 or 4.
            If trg3 = 1 Then
                c = 1
                Do Until c > 61

                    d = 2
                    Do Until d > 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle26_3.Left - 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop

            End If

            ' The right-hand side contact: exactly 30 to the right at the same Top, with couleur 2
            ' or 4 on its g side.
            If trg3 = 1 Then
                f = 1
                Do Until f > 61

                    g = 2
                    Do Until g > 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle26_3.Left + 30 = ctrl3.Left And triangle26_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop

            End If

            ' The overlap check runs once more for the snapped spot above, with the same
            ' self-exclusion by name.
            h = 1
            Do Until h > 61

                i = 1
                Do Until i > 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then
                                    triangle26_3.Enabled = True
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    triangle26_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' Here the first row pairs the lower neighbour's h value chiffre2h with this tile's b
            ' value chiffre1b (5). For example, operation 2 with chiffre2h = 7 reads 7 - 5.
            If trg3 = 1 Then

                Dim calculs As New calculseul()
                calculs.Show()

                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2h
                    calculs.chiffre2.Text = chiffre1b
                    calculs.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calculs.chiffre1.Text = chiffre2h
                        calculs.chiffre2.Text = chiffre1b
                    Else
                        calculs.chiffre1.Text = chiffre1b
                        calculs.chiffre2.Text = chiffre2h
                    End If

                    calculs.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2h
                        calculs.chiffre2.Text = chiffre1b
                    Else

                        calculs.chiffre1.Text = chiffre1b
                        calculs.chiffre2.Text = chiffre2h
                    End If
                    calculs.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calculs.chiffre1.Text = chiffre2h
                        calculs.chiffre2.Text = chiffre1b
                    Else
                        calculs.chiffre1.Text = chiffre1b
                        calculs.chiffre2.Text = chiffre2h
                    End If
                    calculs.signe1.Text = ":"

                End If

                ' The second row pairs chiffre3d with chiffre1g (4), laid out as in the second
                ' attempt.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If

                        calculs.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                        calculs.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculs.chiffre5.Text = chiffre4h
                            calculs.chiffre6.Text = chiffre1b
                        Else
                            calculs.chiffre5.Text = chiffre1b
                            calculs.chiffre6.Text = chiffre4h
                        End If
                        calculs.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4h
                            calculs.chiffre6.Text = chiffre1b
                        Else
                            calculs.chiffre5.Text = chiffre1b
                            calculs.chiffre6.Text = chiffre4h
                        End If
                        calculs.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculs.chiffre5.Text = chiffre4h
                            calculs.chiffre6.Text = chiffre1b
                        Else
                            calculs.chiffre5.Text = chiffre1b
                            calculs.chiffre6.Text = chiffre4h
                        End If
                        calculs.signe3.Text = ":"

                    End If

                End If

                ' Rows without a contact are blanked with "/" and disabled here as well.
                If trd3 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculs.m1.Text = nombrechiffre & " x"
                    calculs.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculs.m3.Text = nombrechiffre & " x"
                        calculs.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculs.m5.Text = nombrechiffre & " x"
                        calculs.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' The placed-tile counter rises by one for each accepted drop, and compteur shows the new
        ' number; a drop that ended in Exit Sub never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that touched no neighbour at all also returns the tile to triangle26_2's
        ' position; no snap took place, so Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_3.Top = triangle26_2.Top
            triangle26_3.Left = triangle26_2.Left
        End If

    End Sub

End Class
