' Handles the mouse-button release on the draggable piece triangle20_1 inside Panel1. A right
' click swaps it for triangle20_2. Any other release first tries to snap the piece beside an
' already placed even-suffixed piece, in three fallback orders: to its right, to its left, then
' above it. Each candidate neighbour is accepted only when the value that couleur_triangle leaves
' in couleur matches that side. Values read through chiffrage are then placed into a new
' calculseul window as arithmetic pairs for the current operation. Class-level fields carry state
' between the passes: the trg/trd/trh flags, the chiffre values, couleur and compteurtriangle. Any
' rejection sends the piece back to triangle20_2's position.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs the whole placement in one pass. It resets the flags, looks for a first neighbour and
    ''' snaps onto it, then checks a second and a third side against that snapped position. It
    ''' rejects overlaps and finally opens the exercise window. Several early Exit Sub paths leave
    ''' the counter unchanged and put the piece back.
    ''' </summary>
    Private Sub triangle20_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_1.MouseUpEvent


        ' Right button swaps the visible face: triangle20_1 is hidden and triangle20_2 is shown in
        ' front. The rest of the handler does not run for triangle20_1 after the swap.
        If e.button = 2 Then
            triangle20_1.Visible = False
            triangle20_2.Visible = True

            ' BringToFront keeps the newly shown face above any controls that overlap it in
            ' Panel1.
            triangle20_2.BringToFront()
            Exit Sub

        End If

        ' Releasing the left button clears _mouseDown. Buttons other than 1 and 2 leave it
        ' unchanged but still run the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are fields, not locals, so they are reset on every release. Results from an
        ' earlier drop must not decide this one. The suffix 1, 2 or 3 tells which fallback order
        ' found the first neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed side values of this piece: chiffre1g is paired with a right-hand neighbour's d
        ' value, chiffre1d with a left-hand neighbour's g value, and chiffre1b with an h value.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 7

        ' Builds every name from triangle1_2 to triangle61_6 with only the even suffixes 2, 4 and
        ' 6. Only those pieces can serve as the first neighbour in this pass.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' For a = 7 and b = 4 this gives "triangle7_4". Names that match no control in
                ' Panel1 are simply never found by the inner loop.
                triangle = "triangle" + a.ToString + "_" + b.ToString

                ' Panel1.Controls is scanned in full for each of the 183 names. The matching loop
                ' does not stop at the first hit, so if several controls qualify, the last one
                ' scanned decides the snap.
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a piece already placed. Only pieces whose
                        ' Top lies above socle1.Top minus one piece height can act as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". The
                            ' length 12 is enough for any suffix. For "triangle7_4" this gives
                            ' "7_4" and couleur1 "coul7_4d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 must be set before this call, and couleur is tested just
                            ' after it. The three steps must stay in this order.
                            couleur_triangle()
                            ' Snap tolerance is ±10 pixels on both axes around the spot 30 pixels
                            ' right of the anchor. Example: anchor at Top 100, Left 200 and piece
                            ' at Top 105, Left 222. The differences are 5 and 222 − 230 = −8, so
                            ' the piece qualifies.
                            If triangle20_1.Top - ctrl.Top <= 10 And triangle20_1.Top - ctrl.Top >= -10 And triangle20_1.Left - (ctrl.Left + 30) <= 10 And triangle20_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts a neighbour on this side. Any other
                                ' value rejects the drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre names the side to read, and chiffred holds the value
                                    ' once chiffrage returns. It is copied at once because later
                                    ' calls reuse the same fields.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is moved to the exact offset, not left at the
                                    ' dropped spot. The later exact-equality tests against other
                                    ' neighbours rely on this alignment.
                                    triangle20_1.Top = ctrl.Top
                                    triangle20_1.Left = ctrl.Left + 30

                                    ' Disabling marks triangle20_1 as placed. The same Enabled =
                                    ' False test is used throughout to recognise placed pieces,
                                    ' and this piece is itself in the odd-suffixed set scanned
                                    ' later.
                                    triangle20_1.Enabled = False
                                    trg1 = 1
                                Else

                                    ' The colour did not fit. The piece goes back to
                                    ' triangle20_2's position and the handler ends. Enabled needs
                                    ' no reset here because it has not been disabled yet.
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next

            Next
        Next


        ' Runs only after a snap to the right of an anchor. It looks for a placed even piece
        ' exactly 30 pixels further right, which touches the piece's other side.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle20_1.Left + 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                    ' This side accepts couleur 3 or 4. The value then fills the
                                    ' second exercise row with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        triangle20_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next
        End If

        ' Third side of the right-snap case: a placed even piece whose Top is exactly 53 pixels
        ' below and at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle20_1.Top + 53 = ctrl3.Top And triangle20_1.Left = ctrl3.Left Then
                                    ' Couleur 1 or 4 is accepted here. chiffre4h then feeds the
                                    ' third exercise row with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else


                                        ' Same rollback as the second-side rejection: back to
                                        ' triangle20_2's spot, enabled again, and no exercise or
                                        ' counter update.
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        triangle20_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap check against odd-suffixed pieces (1, 3, 5). If any placed one sits exactly
        ' where triangle20_1 now is, the drop is undone. This runs before the exercise window is
        ' built, so an overlapping drop never opens one.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle20_1 is itself odd-suffixed and was just disabled by the
                            ' snap. Without the name exclusion it would match itself and every
                            ' successful right snap would be undone.
                            If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                triangle20_1.Enabled = True
                                triangle20_1.Top = triangle20_2.Top
                                triangle20_1.Left = triangle20_2.Left

                                triangle20_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' A right-side snap held, so the exercise window is built from the values collected above.
        If trg1 = 1 Then
            ' A fresh calculseul is created and shown modelessly on each successful drop, so
            ' several such windows can be open at once. Its labels are filled after Show.
            Dim calcul As New calculseul

            calcul.Show()
            ' Addition keeps a fixed order: the neighbour's value first, this piece's own value
            ' second. Numbers are assigned to Text through implicit conversion.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is never negative.
                ' Example: chiffre2d = 3 and chiffre1g = 1 give 3 − 1. If the two are equal, the
                ' Else branch is taken.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is always 1 or 2. This
                ' randomly picks which factor is shown first. Randomize reseeds from the timer
                ' before each pick.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Example: 7 and 1 give
                ' 7 : 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If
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
                    mul = Int(2 * Rnd() + 1)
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

            ' The third row pairs the lower neighbour's chiffre4h with this piece's chiffre1b,
            ' using the same four operation rules as the first row.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' An unused row shows "/" in both operands and its result box. The result box is
            ' disabled so it cannot be answered.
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

            ' With no extra row in use, there is nothing to add up, so the total box is blocked
            ' too.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, every operand in use gets a "nombrechiffre x" prefix
            ' label. Rows that were filled with "/" get no prefix.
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
        ' Second fallback, tried only if no right-side anchor was found. It looks for an anchor
        ' that the piece can sit 30 pixels to the left of.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target spot is now the anchor's Left minus 30. Example: an
                                ' anchor at Left 200 and a piece at 165 give 165 − 170 = −5, which
                                ' is within tolerance.
                                If triangle20_1.Top - ctrl.Top <= 10 And triangle20_1.Top - ctrl.Top >= -10 And triangle20_1.Left - (ctrl.Left - 30) <= 10 And triangle20_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' On this side the anchor must show couleur 3 or 4. Its g
                                    ' value becomes the first operand, paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_1.Top = ctrl.Top
                                        triangle20_1.Left = ctrl.Left - 30
                                        triangle20_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. It records that
                                        ' the snap was to the left of the anchor.
                                        gauche = 1
                                    Else

                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next

                Next

            Next
            ' With the piece left of its anchor, its other side faces a placed piece exactly 30
            ' pixels further left, checked here.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle20_1.Left - 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If
            ' The lower neighbour is checked the same way as in the right-snap case, 53 pixels
            ' straight below the snapped piece.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle20_1.Top + 53 = ctrl3.Top And triangle20_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If
            ' Same overlap rollback as before. It runs again because this path snapped the piece
            ' to a different spot.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                    triangle20_1.Enabled = True

                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left

                                    triangle20_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' A left-side snap held. The same window layout is used, but the first pair is the
            ' anchor's g value against chiffre1d.
            If trg2 = 1 Then
                Dim calcul As New calculseul

                calcul.Show()
                ' Same operation rules as the first path: fixed order for +, larger first for −
                ' and :, and random order for x.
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row pairs the far-left neighbour's d value with chiffre1g.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The lower-row rules are unchanged from the right-snap path.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Placeholder handling is the same as before, driven by the trd2 and trh2 flags.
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
                ' Prefix labels follow the same rows in use.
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

        ' Last fallback, tried only when neither side snap held. The piece is placed 53 pixels
        ' above an anchor, with the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Tolerance check on the spot 53 above the anchor. Example: anchor
                                ' Top 300 and piece Top 250 give 250 − 300 + 53 = 3, which is
                                ' within ±10.
                                If triangle20_1.Top - ctrl.Top + 53 <= 10 And triangle20_1.Top - ctrl.Top + 53 >= -10 And triangle20_1.Left - ctrl.Left <= 10 And triangle20_1.Left - ctrl.Left >= -10 Then
                                    ' Couleur 1 or 4 accepts the anchor's h side. Its value
                                    ' becomes chiffre2h, which is paired with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snap to the exact offset above the anchor, so the side
                                        ' checks below can use exact equality.
                                        triangle20_1.Top = ctrl.Top - 53
                                        triangle20_1.Left = ctrl.Left
                                        triangle20_1.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After an above-snap, a placed even piece exactly 30 pixels to the left is checked
            ' for its d side.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Exact grid match relative to the snapped position. With the
                                    ' piece at Left 200, the neighbour must be at 170.
                                    If triangle20_1.Left - 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If
            ' The right side is then checked for a g value. A match here also sets trd3, so either
            ' side can enable the second row.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Example: with the piece at Left 200, this neighbour must sit
                                    ' at 230 with the same Top.
                                    If triangle20_1.Left + 30 = ctrl3.Left And triangle20_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' Overlap rollback for the above-snap position, identical in rule to the two earlier
            ' checks.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                    triangle20_1.Enabled = True

                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left

                                    triangle20_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' An above-snap held. The first pair is now the anchor's h value against chiffre1b.
            If trg3 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()

                ' Same four operation rules, applied to chiffre2h and chiffre1b.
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row uses chiffre3d with chiffre1g whenever trd3 is set.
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Placeholders and disabled boxes for unused rows, driven by trd3 and trh3.
                If trd3 = 0 Then

                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Prefix labels for the rows in use when chiffremultiple is 1.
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

        ' The counter rises once per drop that snapped by any of the three paths and was not
        ' rolled back. The rollback paths exit before reaching this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor matched on any path, so the piece returns to triangle20_2's position. Enabled
        ' is left unchanged because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle20_1.Top = triangle20_2.Top
            triangle20_1.Left = triangle20_2.Left
        End If
    End Sub


End Class
