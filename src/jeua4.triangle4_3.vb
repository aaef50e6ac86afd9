' Handles a mouse-up on triangle4_3, the piece with edge values 8, 1 and 6. It tries to snap the
' piece next to an already placed even-numbered triangle in Panel1: first to its right, then to
' its left, then above it. A snap is kept only when the edge colours match, checked through the
' shared couleur1/couleur and chiffre fields filled by couleur_triangle and chiffrage. After a
' snap it also checks the neighbours on the other sides and refuses a spot another placed piece
' already holds. It then opens a calculseul form holding one arithmetic pair per touching edge and
' raises the placed-piece counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each early Exit Sub below sends the piece back to triangle4_2's position, or leaves it where
    ''' it is, and skips the counter update at the end, so only a complete pass can change
    ''' compteurtriangle.
    ''' </summary>
    Private Sub triangle4_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_3.MouseUpEvent
        ' Button 2 swaps this piece for triangle4_4 without any placement checks; it is the only
        ' button that skips the logic below.
        If (e.button = 2) Then

            ' The swapped-in piece is brought to the front. The placement checks below do not run
            ' for triangle4_3.
            triangle4_3.Visible = False
            triangle4_4.Visible = True
            triangle4_4.BringToFront()
            Exit Sub

        End If
        ' A left release ends the drag by clearing the shared _mouseDown flag. Every button other
        ' than 2 then goes through the same placement checks.
        If (e.button = 1) Then

            _mouseDown = False

        End If

        ' There is one calculseul form per snap direction: calcul for a snap to the right of an
        ' anchor, calcul2 for a snap to its left, and calcul3 for a snap above it.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' The flags must start at 0 on every release because the later branches test them. trg,
        ' trd and trh mark the anchor, side and bottom contacts. Suffix 1, 2 or 3 names the snap
        ' direction that set them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge values of triangle4_3 itself. Each is paired with the touching
        ' edge value of a neighbour when the calculation form is filled.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1b = 6

        ' Anchor candidates are the even-numbered pieces only: 61 × 3 = 183 names such as
        ' "triangle12_4". Each name is compared against every control in Panel1, so a missing name
        ' simply never matches.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed. Pieces whose Top is not
                        ' above socle1.Top minus one triangle height are still in the base area
                        ' and cannot serve as anchors.
                        If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then


                            ' Mid from position 9 drops the 8-letter "triangle" prefix. For
                            ' example, "triangle12_4" becomes "12_4", giving couleur1 =
                            ' "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' first. The call runs for every placed candidate, even ones that fail
                            ' the distance test.
                            couleur_triangle()
                            ' This is a ±10 px window around the spot 30 px right of the anchor.
                            ' With the anchor at Left 100, Top 200 and the piece at Left 135, Top
                            ' 195, the offsets are 135 − 130 = 5 and −5, so the piece snaps.
                            If triangle4_3.Top - ctrl.Top <= 10 And triangle4_3.Top - ctrl.Top >= -10 And triangle4_3.Left - (ctrl.Left + 30) <= 10 And triangle4_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 is accepted on this edge. Any other value in
                                ' the window rejects the drop outright; no other direction is
                                ' tried.
                                If couleur = 1 Or couleur = 4 Then


                                    ' chiffrage reads chiffre and leaves its result in chiffred,
                                    ' which is copied at once because the next chiffrage call
                                    ' reuses the shared fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what allows the neighbour
                                    ' scans below to use strict equality instead of a window.
                                    triangle4_3.Top = ctrl.Top
                                    triangle4_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. It also makes
                                    ' triangle4_3 match its own name in the later overlap scan,
                                    ' which is why that scan excludes it by name.
                                    triangle4_3.Enabled = False
                                    trg1 = 1

                                Else

                                    ' On a colour mismatch the piece goes back to triangle4_2's
                                    ' position and the handler ends, so the counter is not
                                    ' touched.
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The side and bottom neighbours are looked up only after the snap to the right succeeded,
        ' since they depend on the snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If Not ctrl2.Enabled Then

                                ' The "g" suffix selects the neighbour's edge that faces this
                                ' piece's own right edge, whose value is chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The right-hand neighbour sits exactly 30 px further right on the
                                ' same row.
                                If triangle4_3.Left + 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then

                                    ' Colours 3 or 4 are accepted on this edge. A mismatch undoes
                                    ' the whole snap, including the disabled state set earlier.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        ' Re-enabling returns the piece to the unplaced state so
                                        ' it can be dragged again.
                                        triangle4_3.Enabled = True

                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If

        ' This is the bottom-contact check for the rightward snap; it needs the exact position set
        ' by the snap.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If Not ctrl3.Enabled Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece below sits exactly 53 px lower with the same Left. Its
                                ' "h" edge is paired with this piece's own chiffre1b.
                                If triangle4_3.Top + 53 = ctrl3.Top And triangle4_3.Left = ctrl3.Left Then


                                    ' Colours 2 or 4 are accepted on this edge; anything else
                                    ' reverts the drop and re-enables the piece.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is a single shared field, reused by the bottom
                                        ' checks of the leftward branch.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        triangle4_3.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap test looks at the odd-numbered pieces (1, 3, 5). A placed one at exactly
        ' the same Top and Left means the spot is taken.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If Not ctrl4.Enabled Then

                            ' Without the name test, triangle4_3 itself, disabled by the snap,
                            ' would match its own position and always be rejected.
                            If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle4_3" Then

                                ' The piece returns to its start spot still enabled, so it can be
                                ' dragged again.
                                triangle4_3.Enabled = True
                                triangle4_3.Top = triangle4_2.Top
                                triangle4_3.Left = triangle4_2.Left
                                triangle4_3.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The calculation form is built only when the anchor snap succeeded; the side and bottom
        ' rows are optional.
        If trg1 = 1 Then

            calcul = New calculseul

            ' Show is modeless, so the handler keeps running and fills the labels after the form
            ' is already visible.
            calcul.Show()
            ' For addition the anchor's value is always written first, for example chiffre2d then
            ' 8.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is put first. With chiffre2d = 5 against 8, row
                ' one reads 8 − 5.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 × Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2. This picks one of the two operand orders at random.
                Randomize()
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

                ' Division also puts the larger value first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' Row two exists only when the right-hand neighbour matched. It pairs that neighbour's
            ' chiffre3g with the piece's own chiffre1d.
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

            ' Row three pairs the neighbour below (chiffre4h) with the piece's own bottom value
            ' chiffre1b.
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
            ' Rows with no contact show "/" and their answer box is disabled, so only rows with a
            ' real pair can be filled in.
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
            ' The total box is disabled only when the anchor row is the sole pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand gets the prefix nombrechiffre
            ' followed by "x". Inactive rows keep their text unchanged.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"

                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If

        ' The leftward snap is tried only if the rightward one found nothing. A rejected colour
        ' match above has already ended the handler.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                ' The anchor's "g" edge is used because this piece sits on the
                                ' anchor's left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the anchor, ±10 px. With the
                                ' anchor at Left 200, a piece at Left 165 gives 165 − 170 = −5, so
                                ' it snaps to 170.
                                If triangle4_3.Top - ctrl.Top <= 10 And triangle4_3.Top - ctrl.Top >= -10 And triangle4_3.Left - (ctrl.Left - 30) <= 10 And triangle4_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colours 3 or 4 are accepted here, the same values as for any
                                    ' "g" edge.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's value and is paired later
                                        ' with this piece's own chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle4_3.Top = ctrl.Top
                                        triangle4_3.Left = ctrl.Left - 30
                                        triangle4_3.Enabled = False
                                        trg2 = 1


                                    Else

                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The neighbour checks use the exact position set by the leftward snap.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The piece on the far left sits 30 px further left on the
                                    ' same row. Its "d" edge touches this piece's own left edge.
                                    If triangle4_3.Left - 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with the upward branch and is
                                            ' read from calcul2 and calcul3.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left

                                            triangle4_3.Enabled = True

                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Bottom contact for the leftward snap uses the same 53 px offset and colour rule as
            ' the rightward branch.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle4_3.Top + 53 = ctrl3.Top And triangle4_3.Left = ctrl3.Left Then


                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            ' This overwrites the same chiffre4h field used by the
                                            ' rightward branch. Only one branch can reach here on
                                            ' a given release.
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left

                                            triangle4_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated because the piece may have been moved by the leftward
            ' snap. It runs even when nothing snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then

                                ' The self-exclusion is needed here too, for the same reason as in
                                ' the first overlap scan.
                                If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle4_3" Then

                                    triangle4_3.Enabled = True
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    triangle4_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul2 mirrors calcul: the anchor's chiffre2g is paired with this piece's own right
            ' value chiffre1d.
            If trg2 = 1 Then
                calcul2 = New calculseul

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
                ' The second row pairs the left neighbour's chiffre3d with the piece's own left
                ' value chiffre1g.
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

                ' The bottom row pairs chiffre4h with chiffre1b, the same pairing as the rightward
                ' branch.
                If trh2 = 1 Then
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
                ' Unused rows are blanked with "/" and their answer boxes disabled, as in calcul.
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

                ' The chiffremultiple prefixes are applied only to rows that have a pair.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " " & "x"
                    calcul2.m2.Text = nombrechiffre & " " & "x"

                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " " & "x"
                        calcul2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " " & "x"
                        calcul2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If

        ' The upward snap is tried only when neither horizontal snap happened.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The same anchor filter applies: the piece must be placed and above
                            ' the base area.
                            If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece must sit about 53 px above the anchor. With the anchor
                                ' at Top 300 and Left 100, a piece at Top 250, Left 104 gives 250
                                ' − 300 + 53 = 3 and 4, so it snaps to Top 247, Left 100.
                                If (triangle4_3.Top - ctrl.Top) + 53 <= 10 And (triangle4_3.Top - ctrl.Top) + 53 >= -10 And (triangle4_3.Left - ctrl.Left) <= 10 And (triangle4_3.Left - ctrl.Left) >= -10 Then
                                    ' Colours 2 or 4 are accepted on an "h" edge.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the anchor's value, paired later with
                                        ' the piece's own bottom value chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle4_3.Top = ctrl.Top - 53
                                        triangle4_3.Left = ctrl.Left
                                        triangle4_3.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After an upward snap, the pieces to the left and right on the same row are checked.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour's "d" edge, exactly 30 px to the left,
                                    ' must be colour 1 or 4.
                                    If triangle4_3.Left - 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour is checked next. Both this scan and the previous one set trd3,
            ' so either contact enables row two of calcul3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour sits exactly 30 px further right on the
                                    ' same row. Its "g" edge must be colour 3 or 4.
                                    If triangle4_3.Left + 30 = ctrl3.Left And triangle4_3.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap test, now for the position set by the upward snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then

                                If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle4_3" Then

                                    triangle4_3.Enabled = True
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    triangle4_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul3 pairs the anchor below's chiffre2h with this piece's own bottom value
            ' chiffre1b.
            If trg3 = 1 Then
                calcul3 = New calculseul

                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"

                End If

                ' Row two is filled from chiffre3d and the piece's own chiffre1g.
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

                ' trh3 is only ever reset to 0 in this handler, so this block is skipped and row
                ' three of calcul3 always gets "/".
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If
                ' When neither side neighbour matched, row two is blanked and its answer box
                ' disabled.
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
                ' The total box is disabled when row one is the only active pair.
                If trd3 = 0 And trh3 = 0 Then

                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The prefixes follow the same rule as the other two forms.
                If chiffremultiple = 1 Then

                    calcul3.m1.Text = nombrechiffre & " " & "x"
                    calcul3.m2.Text = nombrechiffre & " " & "x"

                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " " & "x"
                        calcul3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " " & "x"
                        calcul3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If


        ' No anchor was found in any direction, so the piece goes back to triangle4_2's position.
        ' It was never disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle4_3.Top = triangle4_2.Top
            triangle4_3.Left = triangle4_2.Left

        End If

        ' A successful snap counts as one placed triangle, whichever direction it came from.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
        End If
        ' The label is refreshed on every pass that reaches the end, including passes where the
        ' counter did not change.
        compteur.Text = compteurtriangle

    End Sub

End Class
