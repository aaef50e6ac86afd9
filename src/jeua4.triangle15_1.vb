' Handles the release of the draggable triangle piece triangle15_1 on Panel1. It tries three
' placements in a fixed order: right of a fixed even-numbered piece, then left of one, then
' directly above one. Each placement is accepted only when the colour code that couleur_triangle
' yields for the touching edge is allowed. After a snap, the handler looks for further neighbours
' and rejects any overlap with an odd-numbered piece. It then opens one calculseul form with up to
' three operations built from the pieces' values and updates the counter. Every step passes data
' through shared fields: couleur1 must be set before couleur_triangle runs, and chiffre must be
' set before chiffrage runs.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle15_1. A failed placement either sends the piece back to
    ''' triangle15_2's position and exits early, or falls through to the final check, which sends it
    ''' back when nothing snapped. At most one calculseul form opens per call, because the second
    ''' and third placement attempts run only when the earlier ones set no flag.
    ''' </summary>
    Private Sub triangle15_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_1.MouseUpEvent
        ' Only one of these three forms can be created in a single call: calcul for a snap to the
        ' right of a piece, calcul2 for a snap to the left, calcul3 for a snap above.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' Button 2 swaps in triangle15_2 and leaves the handler, so the placement checks below do
        ' not run.
        If (e.button = 2) Then
            triangle15_1.Visible = False
            triangle15_2.Visible = True
            ' Brings the swapped-in piece in front of the other Panel1 pieces so it can be seen
            ' and grabbed.
            triangle15_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any other button except 2 still runs the
        ' placement logic below and leaves _mouseDown as it was.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep their values between calls.
        ' Zeroing all nine here stops a result from an earlier release from leaking into this one.
        ' trg1..3 mark which placement snapped; trd and trh mark the extra neighbours found after
        ' that snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece's own edges. Each is paired with the value read from the
        ' matching edge of a neighbour to build one operation in the calculseul form.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1b = 4

        ' First attempt, a snap to the right of a fixed piece. The two loops build every name from
        ' triangle1_2 to triangle61_6 with an even suffix, and each name scans the whole
        ' Panel1.Controls collection for a control with that name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already fixed in place. It can
                        ' serve as an anchor only if its Top is less than socle1.Top minus
                        ' triangle1_1's height. For example, with socle1.Top = 500 and a height of
                        ' 53, the anchor's Top must be below 447.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 removes the eight letters of "triangle". For
                            ' "triangle7_4" this gives "7_4", so couleur1 becomes "coul7_4d", the
                            ' right-edge key of the anchor.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the call must follow the
                            ' assignment of couleur1.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels on both axes of the slot one step
                            ' (30 px) to the right of the anchor. With the anchor at Left 100, Top
                            ' 200, a drop at Left 135, Top 205 gives differences of 5 and 5, so it
                            ' snaps.
                            If (triangle15_1.Top - ctrl.Top <= 10 And triangle15_1.Top - ctrl.Top >= -10 And triangle15_1.Left - (ctrl.Left + 30) <= 10 And triangle15_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' For a right-side snap, the anchor's right edge must have colour
                                ' code 1 or 4. Any other code rejects the drop at once.
                                If (couleur = 1 Or couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name stored in chiffre. Its result
                                    ' is read from chiffred just after, so these three lines must
                                    ' stay in this order.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Sets the position exactly to the anchor's Top and Left + 30
                                    ' so that the exact-equality neighbour checks below can match.
                                    ' Disabling the piece marks it as fixed, the same way the
                                    ' anchors are recognised.
                                    triangle15_1.Top = ctrl.Top
                                    triangle15_1.Left = (ctrl.Left + 30)
                                    triangle15_1.Enabled = False

                                    trg1 = 1
                                Else
                                    ' Sends the piece back to triangle15_2's position. It has not
                                    ' been disabled yet in this branch, so Enabled is left alone.
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs only after a right-side snap. Because the piece now sits on exact coordinates, a
        ' piece on its right must sit at exactly Left + 30 on the same Top. Unlike the anchor
        ' search, this search has no socle height limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For a piece on the right, the touching edge is that piece's left
                                ' edge, so the key ends in "g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match on the grid. If triangle15_1 was snapped to Left
                                ' 130, a piece to its right must be at Left 160.
                                If (triangle15_1.Left + 30) = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                    ' A left edge is accepted with colour code 3 or 4. On success,
                                    ' chiffreg is read into chiffre3g and trd1 enables the second
                                    ' row of the form.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rollback must also set Enabled back to True,
                                        ' because the snap above disabled the piece. Otherwise the
                                        ' piece would stay fixed away from where it was placed.
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        triangle15_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a piece exactly 53 pixels below at the same Left. Its key ends in "h", and
        ' colour code 2 or 4 is accepted. On success, chiffre4h is filled and trh1 enables the
        ' third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle15_1.Top + 53) = ctrl3.Top And triangle15_1.Left = ctrl3.Left Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        triangle15_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against odd-numbered pieces (suffix 1, 3, 5). Any disabled one sitting on
        ' exactly the same Top and Left rejects the placement before a form is created or the
        ' counter changes.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle15_1 itself has an odd
                            ' suffix and was disabled by the snap, so it would otherwise match its
                            ' own position and always be rejected.
                            If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                ' Enabled is set again before the piece is moved back, because a
                                ' snap above may have disabled it.
                                triangle15_1.Enabled = True
                                triangle15_1.Top = triangle15_2.Top
                                triangle15_1.Left = triangle15_2.Left
                                triangle15_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the calculation form for the right-side snap. The first row always pairs the
        ' anchor's right-edge value chiffre2d with chiffre1g, and the other rows are added only if
        ' their neighbours were found.
        If trg1 = 1 Then
            calcul = New calculseul()
            calcul.Show()
            ' operation selects the symbol and operand order: 1 is "+", 2 is "-", 3 is "x" and 4
            ' is ":". With any other value the rows get no operands or signs from this handler.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger value goes first. With chiffre2d = 7 and chiffre1g =
                ' 4 the row reads 7 - 4. If the values are equal, the Else branch puts chiffre1g
                ' first, which shows the same numbers.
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
                ' The expression reduces to Int(2 * Rnd() + 1). Rnd is in [0, 1), so mul is 1 or
                ' 2. For example, Rnd = 0.7 gives Int(2.4) = 2, and the operands are swapped.
                mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so the dividend is
                ' never the smaller of the two values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's left-edge value chiffre3g with this
            ' piece's chiffre1d. It uses the same rules per operation as the first row.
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
                    mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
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
            ' The third row pairs the lower neighbour's value chiffre4h with chiffre1b.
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
                    mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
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
            ' When no neighbour was found on that side, the row shows "/" placeholders and its
            ' result box is disabled so nothing can be typed into it.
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
            ' The total box is disabled only when both extra rows are missing, so the total is
            ' active whenever at least two operations are shown.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown row's labels get nombrechiffre followed by "
            ' x". Rows two and three are labelled only if they were filled, matching the
            ' placeholder logic above.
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

        ' Second attempt, a snap to the left of a fixed piece. It runs only when the right-side
        ' snap did not happen and the handler has not exited.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' On this side, the touching edge of the anchor is its left edge,
                                ' so the key ends in "g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel tolerance, aimed at the slot 30 px to the left of
                                ' the anchor. With the anchor at Left 100, a drop at Left 65 gives
                                ' 65 - 70 = -5 and snaps to Left 70.
                                If (triangle15_1.Top - ctrl.Top <= 10 And triangle15_1.Top - ctrl.Top >= -10 And triangle15_1.Left - (ctrl.Left - 30) <= 10 And triangle15_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' A left edge accepts colour codes 3 or 4, the same as the
                                    ' neighbour check in the first attempt.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffrage is called with the anchor's key, and the
                                        ' result is read from chiffreg, which becomes the first
                                        ' operand of the form's first row.
                                        chiffre2g = chiffreg
                                        triangle15_1.Top = ctrl.Top
                                        triangle15_1.Left = (ctrl.Left - 30)
                                        triangle15_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only here and is not reset anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a left snap, a further piece on the left must sit at exactly Left - 30 on the
            ' same Top. Its right edge ("d") must have colour code 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle15_1.Left - 30) = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Rollback after a snap: position and Enabled are both
                                            ' restored so the piece can be dragged again.
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower neighbour check is the same as in the first attempt, with key "h" and
            ' codes 2 or 4. Here it sets trh2 and writes chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle15_1.Top + 53) = ctrl3.Top And triangle15_1.Left = ctrl3.Left Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check sits outside the trg2 test, so it runs whenever the first attempt
            ' did not snap, even if the left-side snap also failed.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                    triangle15_1.Enabled = True
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left
                                    triangle15_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Same layout as the first form. The first row pairs the anchor's value chiffre2g with
            ' chiffre1d, and the second row pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                calcul2 = New calculseul()
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction. With chiffre2g = 3 and chiffre1d = 5,
                    ' the row reads 5 - 3.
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
                    ' As above, mul is 1 or 2 at random, so the order of the two factors changes
                    ' from one release to the next.
                    mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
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
                        mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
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
                ' The third row uses chiffre4h and chiffre1b, exactly as in the first form.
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
                        mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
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
                ' Same placeholder and disabling rules as the first form, driven by trd2 and trh2.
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

                ' Multiplier labels are added only for rows that were filled, as in the first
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

        ' Third attempt, a snap directly above a fixed piece. It runs only when neither side snap
        ' happened.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The piece sits above the anchor, so the anchor's touching edge
                                ' is the one whose key ends in "h".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Accepts a drop within 10 pixels of the slot 53 px above the
                                ' anchor. With the anchor at Top 300, a drop at Top 250 gives 250
                                ' - 300 + 53 = 3, and the piece snaps to Top 247 at the anchor's
                                ' Left.
                                If (triangle15_1.Top - ctrl.Top + 53 <= 10 And triangle15_1.Top - ctrl.Top + 53 >= -10 And triangle15_1.Left - ctrl.Left <= 10 And triangle15_1.Left - ctrl.Left >= -10) Then
                                    ' Codes 2 or 4 are accepted, the same set used for lower
                                    ' neighbours in the first two attempts.
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Placed exactly 53 px above the anchor and disabled, so
                                        ' the exact side-neighbour checks below can match.
                                        triangle15_1.Top = ctrl.Top - 53
                                        triangle15_1.Left = ctrl.Left
                                        triangle15_1.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap from above, this looks for a piece exactly 30 px to the left whose
            ' right edge ("d") has code 1 or 4. chiffre3d is filled on success.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle15_1.Left - 30) = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a piece exactly 30 px to the right whose left edge ("g") has code 3 or 4.
            ' On success it sets the same trd3 flag used by the left-side check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle15_1.Left + 30) = ctrl3.Left And triangle15_1.Top = ctrl3.Top Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check against the odd-numbered pieces. Like the earlier checks, it excludes
            ' triangle15_1 by name and restores Enabled before moving the piece back.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                    triangle15_1.Enabled = True
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left
                                    triangle15_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Builds the form for a snap from above. The first row pairs the anchor's value
            ' chiffre2h with chiffre1b.
            If trg3 = 1 Then
                calcul3 = New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first ordering as in the other forms. With chiffre2h = 2 and
                    ' chiffre1b = 4, the row reads 4 - 2.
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
                    mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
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
                ' The second row, when trd3 is set, pairs chiffre3d with chiffre1g.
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
                        mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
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
                        mul = Int((((2 * 1) - 1 + 1) * Rnd()) + 1)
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
                ' When trd3 or trh3 is still 0 here, that row gets "/" placeholders and its result
                ' box is disabled.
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
                ' Multiplier labels follow the same rule as the other forms and are shown only for
                ' filled rows.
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
        ' The counter goes up once per successful placement, whichever attempt succeeded, and
        ' compteur shows the new count. Exits taken for rejected drops skip this line, so they are
        ' not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no attempt snapped, the piece goes back to triangle15_2's position. Enabled is not
        ' touched, because it is only changed on a snap.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_1.Top = triangle15_2.Top
            triangle15_1.Left = triangle15_2.Left
        End If


    End Sub

End Class
