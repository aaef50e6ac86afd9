' Handles the release of the draggable triangle6_6 piece on Panel1. A right click swaps it for
' triangle6_1. Any other release tries to fit the piece beside an already placed piece: first with
' the neighbour on its left, then on its right, then directly above it (53 pixels up). Each later
' attempt runs only if the earlier ones found nothing. A fit requires the neighbour's edge colour
' to match; the code sets couleur1 before couleur_triangle and reads couleur afterwards, and sets
' chiffre before chiffrage and copies chiffred, chiffreg or chiffreb afterwards. Each accepted
' edge pairs that neighbour's number with one of this piece's fixed side values. A success opens a
' calculseul form with up to three operand rows and raises compteurtriangle; a failure sends the
' piece back to triangle6_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised when a drag of triangle6_6 ends. Every button value other than 2 falls through to the
    ''' placement logic below.
    ''' </summary>
    Private Sub triangle6_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_6.MouseUpEvent
        ' Button 2 hides this piece and shows triangle6_1 in front. The placement checks below do
        ' not run for triangle6_6 afterwards.
        If e.button = 2 Then
            ' Hiding this piece and raising triangle6_1 with BringToFront keeps the replacement
            ' visible above any Panel1 controls that overlap its spot.
            triangle6_6.Visible = False
            triangle6_1.Visible = True
            triangle6_1.BringToFront()
            Exit Sub
        End If
        ' Only a button 1 release clears _mouseDown. Other non-2 buttons still run the placement
        ' logic with _mouseDown unchanged.
        If e.button = 1 Then

            _mouseDown = False
        End If
        ' Attempt flags. trg marks the first (snapping) neighbour, and trd and trh mark the two
        ' further edges checked after it. The suffix 1, 2 or 3 names the attempt. They keep values
        ' between calls, so they must be cleared here, because the form rows, the "/" placeholders
        ' and the counter all depend on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers for its g, d and h sides. Each accepted neighbour edge is
        ' paired with one of them. For example, a neighbour on the left supplies its d number,
        ' which is paired with chiffre1g = 8.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1h = 8
        ' First attempt: try to fit against a neighbour on the left. It walks the 183 candidate
        ' names triangle1_1 to triangle61_5, using only odd suffixes 1, 3 and 5. For each name it
        ' compares every control in Panel1 by name, so the cost grows with both counts.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is built from the loop counters. For example, a = 12 and b = 3 give
                ' "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one already fixed on the board. The height test
                        ' only allows snapping while the piece's top is more than one triangle1_1
                        ' height above socle1's top, so a drop low on the base is never joined
                        ' here.
                        If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle". So
                            ' "triangle12_3" becomes couleur1 = "coul12_3d", and the final letter
                            ' selects which of the neighbour's edges is read (d when the neighbour
                            ' is on the left).
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap window is ±10 pixels around the slot 30 pixels right of the
                            ' neighbour, on the same top. Example: a neighbour at Left 100, Top
                            ' 200 and this piece at Left 137, Top 195 give 137 − 130 = 7 and 195 −
                            ' 200 = −5. Both are inside the window, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle6_6.Top - ctrl.Top <= 10 And triangle6_6.Top - ctrl.Top >= -10 And triangle6_6.Left - (ctrl.Left + 30) <= 10 And triangle6_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour 4 is accepted on every edge in this handler. Colours 1, 2
                                ' and 3 each fit only one edge letter: 1 on g, 2 on d, 3 on b.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is given the same coul…d name. The neighbour's
                                    ' number is then taken from chiffred and kept as chiffre2d for
                                    ' row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the later edge checks
                                    ' and the overlap guard compare positions with strict
                                    ' equality, not with a window.
                                    triangle6_6.Top = ctrl.Top
                                    triangle6_6.Left = ctrl.Left + 30
                                    ' Disabling marks triangle6_6 as placed. The loops keep
                                    ' running after a match, so any later candidates are compared
                                    ' against the snapped position.
                                    triangle6_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A close neighbour with an unsuitable colour ends the whole
                                    ' handler. The piece returns to triangle6_1's position, the
                                    ' other two attempts are never tried, and the counter stays
                                    ' unchanged.
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Second edge of the first attempt: an odd placed piece exactly 30 pixels to the right on
        ' the same row. Its g edge is read and accepted with colour 1 or 4, and its number goes to
        ' chiffre3g for row 2.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The offset is exact, not windowed, so only a neighbour already
                                ' aligned to the same 30-pixel grid matches.
                                If triangle6_6.Left + 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' triangle6_6 was disabled by the snap, so a rejection
                                        ' here must re-enable it as it moves back. trg1 stays 1,
                                        ' but Exit Sub skips the form and the counter.
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        triangle6_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If

        ' Third edge of the first attempt: an odd placed piece whose top is exactly 53 pixels
        ' above this one at the same left. Its b edge must show colour 3 or 4, and its number
        ' becomes chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' 53 is the vertical step between rows used throughout this
                                ' handler. Example: this piece at Top 253 matches a piece at Top
                                ' 200.
                                If triangle6_6.Top - 53 = ctrl3.Top And triangle6_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        triangle6_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f


        End If
        ' Overlap guard, run whether or not the first attempt fitted. If any placed piece with an
        ' even suffix (2, 4, 6) other than triangle6_6 sits at exactly the same top and left, the
        ' piece is sent back and re-enabled. The handler then ends before any form opens or the
        ' counter changes.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops triangle6_6 from matching itself, since it has
                            ' an even suffix and is disabled after a snap.
                            If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then
                                triangle6_6.Enabled = True
                                triangle6_6.Top = triangle6_1.Top
                                triangle6_6.Left = triangle6_1.Left
                                triangle6_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' A fitted first attempt opens one calculseul form. Row 1 always pairs chiffre2d with
        ' chiffre1g. Rows 2 and 3 are filled only when trd1 or trh1 was set.
        If trg1 = 1 Then

            Dim calcul As New calculseul

            ' Show is non-modal, so the form appears at once and this handler keeps filling its
            ' fields and finishes without waiting for an answer.
            calcul.Show()
            ' operation chooses the sign and the operand order. 1 adds with the neighbour's number
            ' first. 2 subtracts and 4 divides, each with the larger number first. 3 multiplies in
            ' random order. Any other value leaves the row's labels as the form already has them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger first: chiffre2d = 3 with chiffre1g = 8 fails the test, so the row reads
                ' 8 − 3 rather than 3 − 8.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd, which returns a value in [0, 1). So 2 * Rnd() + 1 lies in
                ' [1, 3), and Int gives 1 or 2 with equal chance. That choice decides which
                ' operand is shown first in the multiplication.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g number (chiffre3g) with this piece's
            ' chiffre1d, using the same order rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' As in row 1, subtraction and division put the larger of chiffre3g and
                    ' chiffre1d in chiffre3.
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
            ' Row 3 pairs the upper neighbour's b number (chiffre4b) with this piece's chiffre1h,
            ' ordered the same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If

            End If
            ' A row with no neighbour shows "/" in both operands and its result. Its result box is
            ' disabled so it cannot be filled in.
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
            ' With neither extra row present, only row 1 remains, and the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand label gets nombrechiffre followed by "
            ' x". m1 and m2 are always set; m3/m4 and m5/m6 are set only for rows that were
            ' filled.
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
        ' Second attempt, run only when the first found no neighbour on the left. Here the
        ' neighbour is on the right: the slot is 30 pixels left of it, and its g edge must be 1 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Window example: a neighbour at Left 200, Top 80 and this piece
                                ' at Left 165, Top 84 give 165 − 170 = −5 and 4. Both are within
                                ' ±10, so the piece snaps to Left 170, Top 80.
                                If triangle6_6.Top - ctrl.Top <= 10 And triangle6_6.Top - ctrl.Top >= -10 And triangle6_6.Left - (ctrl.Left - 30) <= 10 And triangle6_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's g number is kept as chiffre2g for row 1
                                        ' of the second form.
                                        chiffre2g = chiffreg
                                        triangle6_6.Top = ctrl.Top
                                        triangle6_6.Left = ctrl.Left - 30
                                        triangle6_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not among the
                                        ' values cleared at the start of the handler.
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a close but wrongly coloured
                                        ' neighbour ends the handler with the piece sent back to
                                        ' triangle6_1's position.
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Further edge of the second attempt: an odd placed piece exactly 30 pixels to the
            ' left on the same row. Its d edge must be 2 or 4, and its number goes to chiffre3d
            ' with trd2 set.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle6_6.Left - 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The snap disabled the piece, so this rejection
                                            ' re-enables it while moving it back.
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If
            ' Upper edge of the second attempt, checked the same way as in the first: 53 pixels
            ' up, same left, b colour 3 or 4. It writes the same chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle6_6.Top - 53 = ctrl3.Top And triangle6_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If
            ' Same overlap guard against placed even-suffixed pieces, applied after the second
            ' attempt. On a hit the piece is returned and re-enabled before any form or count.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then
                                    triangle6_6.Enabled = True
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    triangle6_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Second form rows: chiffre2g with chiffre1d, then chiffre3d with chiffre1g, then
            ' chiffre4b with chiffre1h. Each side's neighbour number meets this piece's value for
            ' the same side.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul

                calcul2.Show()
                ' Per-operation rules match the first form: + keeps the neighbour first, − and :
                ' put the larger first, and x picks a random order.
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
                    ' Same Rnd draw as above: Int(2 * Rnd() + 1) yields 1 or 2 to choose the
                    ' operand order.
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
                ' Row 2 is filled only when a left-hand neighbour was accepted in this attempt.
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
                ' Row 3 is filled only when an upper neighbour was accepted. It uses chiffre4b
                ' with chiffre1h.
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
                ' Rows without a neighbour show "/" and have their result box disabled, matching
                ' the first form.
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
                ' The nombrechiffre prefix labels follow the same pattern, limited to rows that
                ' are filled.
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


        ' Third attempt, run only when both side attempts failed. This piece must sit 53 pixels
        ' below an odd placed piece, within ±10 pixels on each axis, and that piece's b edge must
        ' be colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' Example: a neighbour at Top 100, Left 40 and this piece at Top
                                ' 160, Left 45 give 160 − 100 − 53 = 7 and 45 − 40 = 5. Both fit,
                                ' so the piece snaps to Top 153, Left 40.
                                If triangle6_6.Top - ctrl.Top - 53 <= 10 And triangle6_6.Top - ctrl.Top - 53 >= -10 And triangle6_6.Left - ctrl.Left <= 10 And triangle6_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' The upper neighbour's b number becomes chiffre2b, which
                                        ' row 1 of the third form pairs with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle6_6.Top = ctrl.Top + 53
                                        triangle6_6.Left = ctrl.Left
                                        triangle6_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A close upper neighbour with an unsuitable b colour
                                        ' sends the piece back and ends the handler, leaving the
                                        ' counter unchanged.
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Left-hand edge of the third attempt: an odd piece exactly 30 pixels to the left on
            ' the same row. Its d edge must be 2 or 4, its number goes to chiffre3d, and trd3 is
            ' set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle6_6.Left - 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Rejections after the snap re-enable the piece as
                                            ' they move it back.
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Right-hand edge of the third attempt: an odd piece exactly 30 pixels to the right.
            ' Its g edge must be 1 or 4, and its number goes to chiffre4g. Here trh3 flags this
            ' side neighbour, not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle6_6.Left + 30 = ctrl3.Left And triangle6_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap guard again, now against the position set by the third attempt's snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then
                                    triangle6_6.Enabled = True
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    triangle6_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Third form rows: chiffre2b with chiffre1h, then chiffre3d with chiffre1g, then
            ' chiffre4g with chiffre1d. Ordering per operation is the same as in the other forms.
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
                    ' The same 1-or-2 random draw decides the multiplication order for row 1.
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
                ' Row 3 of this form uses the right-hand neighbour's g number against this piece's
                ' chiffre1d.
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
                ' Missing rows are blanked with "/" and their result boxes disabled, and the total
                ' is disabled when both extra rows are missing.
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
                ' The nombrechiffre labels are set for row 1, plus rows 2 and 3 only when they
                ' were filled.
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
        ' No attempt fitted, so the piece goes back to triangle6_1's position. Enabled is left
        ' alone because, on this path, no snap ever disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_6.Top = triangle6_1.Top
            triangle6_6.Left = triangle6_1.Left
        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each later attempt runs only after
        ' the earlier ones failed. So each successful release adds exactly one to
        ' compteurtriangle, and the new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
