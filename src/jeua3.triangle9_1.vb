' Handles the release of the draggable tile triangle9_1. A right click swaps it for triangle9_2;
' any other release tries to snap it beside a placed tile. Three attempts run in a fixed order: to
' the right of a tile, then to its left, then above it, and each later attempt runs only if no
' earlier one snapped. A snap needs a fitting colour code on the touched edge. It then looks for
' further touching tiles, refuses a spot already held by an odd-numbered tile, and opens a
' calculseul window pairing triangle9_1's numbers with those of the touching tiles. triangle9_2's
' position is where triangle9_1 returns when a drop is refused, and a successful drop adds one to
' the on-screen counter.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle9_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_1.MouseUpEvent
        ' In the VB mouse-button codes used by this event, 2 is the right button; it swaps the
        ' visible tile to triangle9_2. The handler leaves here, so the placement logic below does
        ' not run after a right click.
        If e.button = 2 Then
            triangle9_1.Visible = False
            triangle9_2.Visible = True
            ' BringToFront lifts triangle9_2 above its sibling controls in the z-order so that
            ' neighbouring tiles do not hide it.
            triangle9_2.BringToFront()
            Exit Sub
        End If
        ' Button code 1 is the left button, and only it clears _mouseDown. Any button other than 1
        ' or 2 skips this and still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These flags are not declared in this handler, so they are zeroed on every release. trgN
        ' records that attempt N snapped, and trdN and trhN record that attempt N found a further
        ' touching tile. Values left from an earlier drop would otherwise add rows to the window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle9_1's own three numbers. Each operation built below pairs a
        ' neighbour's number with one of them: the g value for the first contact when snapping
        ' right of a tile, the d value when snapping left, and the b value for vertical contacts.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 5

        ' Tries every even-suffixed name from triangle1_2 to triangle61_6, 183 names in all, and
        ' scans every control in Panel1 for each one. triangle9_1 ends in _1, so it is never
        ' tested against itself here.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled tile counts as placed, since this handler disables
                        ' triangle9_1 when it snaps. Only tiles whose Top lies above socle1.Top
                        ' minus one tile height, taken from triangle1_1, can be snapped to.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8-letter prefix "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". The trailing letter picks
                            ' the edge entry that couleur_triangle is called on before couleur is
                            ' tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            'la couleur du triangle correspond-t-elle à la couleur de l'autre triangle?

                            If triangle9_1.Top - ctrl.Top <= 10 And triangle9_1.Top - ctrl.Top >= -10 And _
                                triangle9_1.Left - (ctrl.Left + 30) <= 10 And triangle9_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' The range test above accepts a release within 10 pixels each way
                                ' of the slot 30 pixels right of the tile. With the tile at Top
                                ' 100, Left 200, a release at Top 107, Left 238 gives differences
                                ' of 7 and 8 and is taken. This edge accepts only colour codes 2
                                ' or 4; code 4 is accepted on every edge in this handler.
                                If couleur = 2 Or _
                                    couleur = 4 Then

                                    ' chiffre gets the same d entry name, chiffrage is called on
                                    ' it, and the chiffred it leaves becomes the neighbour's
                                    ' number for the first operation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Moves triangle9_1 exactly onto the slot so the
                                    ' exact-equality neighbour checks below can match. It is then
                                    ' disabled so the later tests treat it as placed.
                                    triangle9_1.Top = ctrl.Top
                                    triangle9_1.Left = ctrl.Left + 30
                                    triangle9_1.Enabled = False

                                    ' The snap loop keeps running after a match, so every
                                    ' remaining name is still tested against the new position.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch inside the snap range sends triangle9_1
                                    ' back to triangle9_2's position and ends the drop. No window
                                    ' opens and the counter stays as it was.
                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left

                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' With the tile snapped, looks for a placed tile exactly 30 pixels to its right at the
        ' same Top. This check has no socle1 limit and needs code 3 or 4 on that tile's g entry.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle9_1.Left + 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then

                                    If couleur = 3 Or _
                                        couleur = 4 Then
                                        ' The neighbour's g number becomes the left operand of the
                                        ' second operation, paired with chiffre1d.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap: triangle9_1 moves back
                                        ' to triangle9_2's position and is enabled again, so the
                                        ' disabled-tile tests no longer see it as placed.
                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left
                                        triangle9_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If


        ' Same search for a placed tile directly below, whose Top is exactly 53 pixels greater at
        ' the same Left. It needs code 1 or 4 on that tile's h entry and feeds the third
        ' operation.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If triangle9_1.Top + 53 = ctrl3.Top And triangle9_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or _
                                        couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre4h is shared with the other two attempts, which
                                        ' read it for their third row as well.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left
                                        triangle9_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Refuses a spot already taken: a placed tile with an odd suffix (_1, _3 or _5) at exactly
        ' triangle9_1's Top and Left sends triangle9_1 back. This check runs whether or not the
        ' snap above happened.
        For h = 1 To 61 Step 1

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle9_1 was just disabled and
                            ' ends in _1. Without it, the tile would find itself at its own
                            ' position and every snap would be undone.
                            If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                ' Leaving here skips both the exercise window and the counter.
                                triangle9_1.Enabled = True
                                triangle9_1.Top = triangle9_2.Top
                                triangle9_1.Left = triangle9_2.Left

                                triangle9_1.Enabled = True

                                Exit Sub
                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Builds the exercise window only after a right-side snap. Show is not modal, so the
        ' handler keeps filling labels after the window appears, and each accepted drop opens a
        ' new window of its own.
        If trg1 = 1 Then

            Dim cal As New calculseul
            cal.Show()

            ' operation picks the arithmetic, shown by the sign label: 1 adds, 2 subtracts, 3
            ' multiplies, 4 divides. Any other value leaves the first row's labels untouched.
            If operation = 1 Then

                ' Addition keeps the neighbour's number on the left and triangle9_1's number on
                ' the right.
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first, so the shown difference is never
                ' negative. With chiffre2d = 3 and chiffre1g = 4 the row reads 4 - 3. Equal
                ' numbers take the else branch, which gives the same row either way.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' The order of factors does not change a product, so it is drawn at random.
                ' Randomize reseeds from the system timer, and Rnd returns a value from 0 up to
                ' but not including 1, so Int(2 * Rnd + 1) is 1 or 2. For example, 0.7 gives
                ' Int(2.4) = 2, which swaps the operands.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If

                cal.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger number first, so 9 and 3 give 9 : 3 whichever edge
                ' supplied each number.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If

            ' The second row appears only if a tile was found to the right. It pairs that tile's g
            ' number with triangle9_1's d value, using the same per-operation ordering as the
            ' first row.
            If trd1 = 1 Then

                If operation = 1 Then

                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = ":"
                End If

            End If

            ' The third row, for the tile below, pairs chiffre4h with the b value using the same
            ' ordering rules.
            If trh1 = 1 Then

                If operation = 1 Then

                    cal.chiffre5.Text = chiffre4h
                    cal.chiffre6.Text = chiffre1b
                    cal.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = ":"
                End If

            End If

            ' A row with no touching tile is filled with "/" and its answer box is disabled, so
            ' only the operations that exist can be answered.
            If trd1 = 0 Then
                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, leaving a single
            ' operation.
            If trd1 = 0 And trh1 = 0 Then

                cal.total.Text = "/"
                cal.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label of every row in use gets nombrechiffre
            ' followed by " x" as a prefix. Rows filled with "/" get no prefix.
            If chiffremultiple = 1 Then

                cal.m1.Text = nombrechiffre & " x"
                cal.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    cal.m3.Text = nombrechiffre & " x"
                    cal.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    cal.m5.Text = nombrechiffre & " x"
                    cal.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' The second attempt runs only when no right-side snap happened. It mirrors the first,
        ' snapping triangle9_1 to the slot 30 pixels left of a placed tile that has code 3 or 4 on
        ' its g entry.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Same naming as before, now ending in g: triangle7_2 gives
                                ' couleur1 = "coul7_2g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                'la couleur du triangle correspond-t-elle à la couleur de l'autre triangle?

                                If triangle9_1.Top - ctrl.Top <= 10 And triangle9_1.Top - ctrl.Top >= -10 And _
                                    triangle9_1.Left - (ctrl.Left - 30) <= 10 And triangle9_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The range test centres on ctrl.Left - 30. With the tile at
                                    ' Left 200, releases from Left 160 to 180 qualify, provided
                                    ' Top is within 10 pixels.
                                    If couleur = 3 Or _
                                        couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle9_1.Top = ctrl.Top
                                        triangle9_1.Left = ctrl.Left - 30
                                        triangle9_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch; this handler
                                        ' never resets or reads it.
                                        gauche = 1
                                    Else
                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Looks for a placed tile exactly 30 pixels further left with code 2 or 4 on its d
            ' entry. Its number becomes the second row's left operand, paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If triangle9_1.Left - 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or _
                                            couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If
            'fin de la boucle if trg2=1 précédente

            If trg2 = 1 Then

                ' The below check matches the one in the first attempt and writes the same
                ' chiffre4h, now flagged by trh2.
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle9_1.Top + 53 = ctrl3.Top And triangle9_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or _
                                            couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' The occupied-spot check is repeated for this attempt's new position, with the same
            ' self-exclusion by name.
            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And _
                                                ctrl4.Name <> "triangle9_1" Then
                                    triangle9_1.Enabled = True
                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left

                                    triangle9_1.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' This window is built from the second attempt's flags. Its first row pairs the
            ' neighbour's g number with the d value.
            If trg2 = 1 Then

                Dim cal2 As New calculseul
                cal2.Show()

                If operation = 1 Then

                    cal2.chiffre1.Text = chiffre2g
                    cal2.chiffre2.Text = chiffre1d
                    cal2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' As in the first window, division puts the larger of chiffre2g and chiffre1d
                    ' first.
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If

                    cal2.signe1.Text = ":"
                End If

                ' Second row: the tile further left, its d number paired with the g value.
                If trd2 = 1 Then

                    If operation = 1 Then
                        cal2.chiffre3.Text = chiffre3d
                        cal2.chiffre4.Text = chiffre1g
                        cal2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If

                        cal2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = ":"

                    End If

                End If

                ' The third row reads chiffre4h from the below check and pairs it with chiffre1b,
                ' as in the first attempt.
                If trh2 = 1 Then

                    If operation = 1 Then

                        cal2.chiffre5.Text = chiffre4h
                        cal2.chiffre6.Text = chiffre1b
                        cal2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = ":"
                    End If

                End If

                ' Missing rows are dashed and their answer boxes disabled, following the same
                ' rules as the first window.
                If trd2 = 0 Then
                    cal2.chiffre3.Text = "/"
                    cal2.chiffre4.Text = "/"
                    cal2.resultat2.Text = "/"
                    cal2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    cal2.chiffre5.Text = "/"
                    cal2.chiffre6.Text = "/"
                    cal2.resultat3.Text = "/"
                    cal2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    cal2.total.Text = "/"
                    cal2.total.Enabled = False

                End If

                ' Operand prefixes follow the same rule as in the first window, keyed to trd2 and
                ' trh2.
                If chiffremultiple = 1 Then

                    cal2.m1.Text = nombrechiffre & " x"
                    cal2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        cal2.m3.Text = nombrechiffre & " x"
                        cal2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        cal2.m5.Text = nombrechiffre & " x"
                        cal2.m6.Text = nombrechiffre & " x"

                    End If

                End If
                'fin de la boucle préécente if trg2 = 1
            End If

        End If


        ' The third attempt runs only when neither side snap happened. It snaps triangle9_1
        ' directly above a placed tile, so its Top becomes the tile's Top minus 53, and it needs
        ' code 1 or 4 on that tile's h entry.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                'la couleur du triangle correspond-t-elle à la couleur de l'autre triangle?

                                If triangle9_1.Top - ctrl.Top + 53 <= 10 And triangle9_1.Top - ctrl.Top + 53 >= -10 And _
                                    triangle9_1.Left - ctrl.Left <= 10 And triangle9_1.Left - ctrl.Left >= -10 Then

                                    ' Because 53 is added inside the test, the range centres on
                                    ' ctrl.Top - 53. A tile at Top 300 and a release at Top 250
                                    ' give 250 - 300 + 53 = 3, so the drop is taken and Top
                                    ' becomes 247.
                                    If couleur = 1 Or _
                                        couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre2h becomes the first row's left operand, paired
                                        ' with chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle9_1.Top = ctrl.Top - 53
                                        triangle9_1.Left = ctrl.Left
                                        triangle9_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Looks for a placed tile exactly 30 pixels to the left with code 2 or 4 on its d
            ' entry, recorded in trd3 and chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle9_1.Left - 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or _
                                            couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Then looks for a placed tile exactly 30 pixels to the right with code 3 or 4 on its
            ' g entry, which stores chiffre3g. Both side checks set the same trd3 flag.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle9_1.Left + 30 = ctrl3.Left And triangle9_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or _
                                            couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The occupied-spot check runs once more for the vertical snap position.
            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                    triangle9_1.Enabled = True
                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left

                                    triangle9_1.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' Window for the vertical snap. The first row pairs chiffre2h with the b value; the
            ' second row, shown when trd3 is 1, reads chiffre3d and chiffre1g.
            If trg3 = 1 Then

                Dim cal3 As New calculseul
                cal3.Show()

                If operation = 1 Then

                    cal3.chiffre1.Text = chiffre2h
                    cal3.chiffre2.Text = chiffre1b
                    cal3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        cal3.chiffre3.Text = chiffre3d
                        cal3.chiffre4.Text = chiffre1g
                        cal3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        cal3.chiffre5.Text = chiffre4h
                        cal3.chiffre6.Text = chiffre1b
                        cal3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = ":"
                    End If

                End If

                ' Rows without a touching tile are dashed and disabled, following the earlier
                ' rules.
                If trd3 = 0 Then
                    cal3.chiffre3.Text = "/"
                    cal3.chiffre4.Text = "/"
                    cal3.resultat2.Text = "/"
                    cal3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    cal3.chiffre5.Text = "/"
                    cal3.chiffre6.Text = "/"
                    cal3.resultat3.Text = "/"
                    cal3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    cal3.total.Text = "/"
                    cal3.total.Enabled = False

                End If

                ' Operand prefixes follow the same chiffremultiple rule, keyed to trd3 and trh3.
                If chiffremultiple = 1 Then

                    cal3.m1.Text = nombrechiffre & " x"
                    cal3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        cal3.m3.Text = nombrechiffre & " x"
                        cal3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        cal3.m5.Text = nombrechiffre & " x"
                        cal3.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If


        End If

        ' Any successful snap, whichever attempt made it, adds one to compteurtriangle and shows
        ' it in the compteur label. Execution reaches this point only if no occupied-spot check or
        ' neighbour mismatch returned earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        Else

            If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
                ' With no snap at all, triangle9_1 returns to triangle9_2's position, so a drop
                ' away from every placed tile is undone.
                triangle9_1.Top = triangle9_2.Top
                triangle9_1.Left = triangle9_2.Left
            End If
        End If

    End Sub
End Class
