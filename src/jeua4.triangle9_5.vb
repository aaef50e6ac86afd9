' Handles the mouse-up of the triangle9_5 piece on jeua4. A right click swaps it for triangle9_6,
' while any other release tries to snap it beside an already placed piece in Panel1 and then
' builds an arithmetic exercise from the touching edges. Placed pieces are found by rebuilding
' control names of the form triangle<n>_<k> and comparing them with each control's Name, and
' Enabled = False marks a piece as placed. Three anchor placements are tried in a fixed order
' (anchor on the left, anchor on the right, anchor below), each followed by exact-position checks
' for further neighbours whose edge values are read through couleur_triangle and chiffrage using
' keys built in couleur1 and chiffre. An accepted placement opens a calculseul form filled
' according to the shared operation setting and bumps the placed-piece counter, and every
' rejection sends the piece back to triangle9_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle9_5. In the button codes tested here, 2 is
    ''' the right button and 1 the left, and any other code falls through to the placement logic
    ''' just like the left button.
    ''' </summary>
    Private Sub triangle9_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_5.MouseUpEvent
        ' A right click only swaps the visible piece for triangle9_6 and raises it above its
        ' siblings. It exits before any placement, so triangle9_6 keeps whatever position it
        ' already had and no flag or counter is touched.
        If e.button = 2 Then
            triangle9_5.Visible = False
            triangle9_6.Visible = True
            triangle9_6.BringToFront()
            Exit Sub
        End If
        ' The drag flag is cleared only for the left button, but the placement tests below still
        ' run for every non-right button.
        If e.button = 1 Then _mouseDown = False
        ' These flags are not declared in this method, so they keep their values between calls and
        ' must be zeroed on every release. The later tests read 0 as "not found": trg1, trg2 and
        ' trg3 record which of the three anchor placements succeeded, trd and trh record whether a
        ' side or bottom neighbour was found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Edge values of this piece. Throughout the method, chiffre1g is paired with the value of
        ' a piece on its left, chiffre1d with a piece on its right, and chiffre1b with a piece
        ' below it, to form the operands of the exercise.
        chiffre1g = 9
        chiffre1d = 5
        chiffre1b = 4

        ' First attempt: look for a placed piece that triangle9_5 was dropped just to the right
        ' of. Only names with even suffixes _2, _4 and _6 are built for n from 1 to 61, and each
        ' name is compared with every control in Panel1, so a name with no matching control simply
        ' never matches.
        For opg = 1 To 61
            For opb = 2 To 6 Step 2
                triangle = "triangle" & opg & "_" & opb
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled means already placed. The Top limit keeps out pieces lying
                        ' lower than one triangle height above socle1's Top, so those can never
                        ' serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", and the
                            ' length of 12 just takes the rest of the name. For example,
                            ' "triangle12_4" gives the key "coul12_4d". The "d" suffix selects
                            ' that piece's right-hand edge, the one that touches this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, and couleur1 is the only
                            ' input prepared for it.
                            couleur_triangle()
                            ' Tolerance of 10 px on each axis around the spot 30 px to the right
                            ' of the anchor. For example, with the anchor at Top 100 and Left 200,
                            ' a drop at Top 107 and Left 236 gives differences of 7 and 6, so it
                            ' snaps to Top 100 and Left 230.
                            If triangle9_5.Top - ctrl.Top <= 10 And triangle9_5.Top - ctrl.Top >= -10 And triangle9_5.Left - (ctrl.Left + 30) <= 10 And triangle9_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' For a right-hand edge, only colour codes 3 and 4 are accepted.
                                ' Any other code rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given a key of the same form as the colour key
                                    ' and yields chiffred. That value is copied into chiffre2d,
                                    ' the operand paired with this piece's left value chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot is required because the neighbour
                                    ' passes below use exact equality on Top and Left. Disabling
                                    ' the piece marks it as placed, which is the same test the
                                    ' scans use to recognise the other placed pieces.
                                    triangle9_5.Top = ctrl.Top
                                    triangle9_5.Left = ctrl.Left + 30
                                    triangle9_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection: the piece goes to triangle9_2's position and the
                                    ' method stops, skipping the exercise and the counter. It has
                                    ' not been disabled yet on this path, so it stays movable.
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' After a left anchor, look for a placed piece sitting exactly 30 px to the right at the
        ' same Top. Unlike the anchor scan, this pass applies no socle1 limit.
        If trg1 = 1 Then
            For opd = 1 To 61
                For opdg = 2 To 6 Step 2
                    triangle2 = "triangle" & opd & "_" & opdg
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix reads the neighbour's left-hand edge, the one
                                ' touching this piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle9_5.Left + 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then

                                    ' A left-hand edge accepts colour codes 1 and 4. Its value
                                    ' becomes chiffre3g, which is paired with chiffre1d in the
                                    ' second row of the exercise.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection must re-enable the piece, because the
                                        ' anchor step already disabled it. Without this, the piece
                                        ' would sit at triangle9_2's spot still marked as placed.
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        triangle9_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Look for a placed piece exactly 53 px lower at the same Left. For example, an anchored
        ' piece at Top 100 matches a neighbour at Top 153. That neighbour's "h" edge must have
        ' colour code 2 or 4.
        If trg1 = 1 Then
            For ophb = 1 To 61
                For ophg = 2 To 6 Step 2
                    triangle3 = "triangle" & ophb & "_" & ophg
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle9_5.Top + 53 = ctrl3.Top And triangle9_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The neighbour's value becomes chiffre4h, which is paired
                                        ' with chiffre1b in the third row of the exercise.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' The same re-enable as in the right-neighbour pass
                                        ' applies here, because the piece was disabled when it
                                        ' snapped to the anchor.
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        triangle9_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If


        ' Occupancy check among the odd-suffixed pieces _1, _3 and _5. A placed one at exactly the
        ' same Top and Left means the spot is taken. triangle9_5 itself has an odd suffix and is
        ' disabled once snapped, so the name test keeps it from matching itself.
        For opv = 1 To 61
            For opvb = 1 To 5 Step 2
                triangle4 = "triangle" & opv & "_" & opvb
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                ' The piece is returned unplaced to triangle9_2's position, and
                                ' the method exits before the exercise is built and before the
                                ' counter is incremented.
                                triangle9_5.Enabled = True
                                triangle9_5.Top = triangle9_2.Top
                                triangle9_5.Left = triangle9_2.Left
                                triangle9_5.Enabled = True
                                Exit Sub

                            End If
                        End If

                    End If

                Next
            Next
        Next
        ' Builds the exercise for a left anchor. Row 1 always pairs the anchor's value with
        ' chiffre1g, row 2 is filled only if a right neighbour was found, and row 3 only if a
        ' bottom neighbour was found.
        If trg1 = 1 Then
            ' A new calculseul form is created on each successful placement. Show is not modal, so
            ' the handler goes on to fill the form's fields after it is displayed.
            Dim calcul As calculseul
            calcul = New calculseul
            calcul.Show()
            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication
            ' shown as "x", and 4 division shown as ":". Any other value leaves the row 1 operands
            ' and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value is put first so the difference is never negative. For example,
                ' chiffre2d = 3 and chiffre1g = 9 show "9 - 3". When the two values are equal, the
                ' Else branch shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. That gives a coin-flip on which factor is shown first. Randomize reseeds
                ' before each draw.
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
                ' Division also puts the larger value first, so the dividend is never smaller than
                ' the divisor. For example, 5 and 9 show "9 : 5".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's left-edge value chiffre3g with this piece's right
            ' value chiffre1d, using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value is put first so the row 2 difference is never negative.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' This is a fresh coin-flip, independent of row 1, that decides the factor
                    ' order in row 2.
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
            ' Row 3 pairs the bottom neighbour's value chiffre4h with this piece's bottom value
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value is put first for subtraction, as in the other rows.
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
            ' Any row without a neighbour shows "/" everywhere, and its result box is disabled so
            ' no answer can be typed there.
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
            ' With only row 1 filled, the total box is also blanked with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand label gets the prefix nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 gives "3 x". m1 and m2 are always
            ' set, while m3 to m6 are set only for rows that exist.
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
        ' Second attempt, tried only when no left anchor was found: look for a placed piece that
        ' triangle9_5 was dropped just to the left of.
        If trg1 = 0 Then
            For opg = 1 To 61
                For opb = 2 To 6 Step 2
                    triangle = "triangle" & opg & "_" & opb
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "g" key reads the anchor's left-hand edge, which touches
                                ' this piece's right side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the anchor, within 10 px on
                                ' each axis. For example, with the anchor at Top 100 and Left 200,
                                ' a drop at Top 95 and Left 165 gives differences of -5 and -5, so
                                ' it snaps to Top 100 and Left 170.
                                If triangle9_5.Top - ctrl.Top <= 10 And triangle9_5.Top - ctrl.Top >= -10 And triangle9_5.Left - (ctrl.Left - 30) <= 10 And triangle9_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' A left-hand edge accepts colour codes 1 and 4. The anchor's
                                    ' value becomes chiffre2g, which is paired with this piece's
                                    ' right value chiffre1d in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_5.Top = ctrl.Top
                                        triangle9_5.Left = ctrl.Left - 30
                                        triangle9_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not read
                                        ' anywhere in this method.
                                        gauche = 1
                                    Else
                                        ' No re-enable is needed here, since nothing on this path
                                        ' has disabled the piece yet.
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' With a right anchor, look for a placed piece exactly 30 px to the left at the same
            ' Top. Its right-hand edge must have colour code 3 or 4, and its value becomes
            ' chiffre3d.
            If trg2 = 1 Then
                For opd = 1 To 61
                    For opdg = 2 To 6 Step 2
                        triangle2 = "triangle" & opd & "_" & opdg
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_5.Left - 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece was disabled when it snapped to the
                                            ' anchor, so a rejection here re-enables it as it
                                            ' returns to triangle9_2's position.
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The bottom-neighbour pass is the same as for a left anchor: exactly 53 px lower, "h"
            ' edge with colour code 2 or 4. It sets chiffre4h and trh2.
            If trg2 = 1 Then
                For ophb = 1 To 61
                    For ophg = 2 To 6 Step 2
                        triangle3 = "triangle" & ophb & "_" & ophg
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle9_5.Top + 53 = ctrl3.Top And triangle9_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same occupancy check against placed odd-suffixed pieces, now run for the
            ' right-anchor placement.
            For opv = 1 To 61
                For opvb = 1 To 5 Step 2
                    triangle4 = "triangle" & opv & "_" & opvb
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                    triangle9_5.Enabled = True
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    triangle9_5.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' Exercise for a right anchor. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs the
            ' left neighbour's chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value is put first for subtraction so the result is never
                    ' negative.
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

                ' Row 2 is filled only when trd2 shows a left neighbour was found.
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
                ' Row 3 is filled only when trh2 shows a bottom neighbour was found.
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
                ' Missing rows are blanked with "/" and their answer boxes disabled, exactly as
                ' for the left anchor.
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
                ' The multiplier labels follow the same rule as for the left anchor, with trd2 and
                ' trh2 deciding whether rows 2 and 3 get them.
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
        ' Third attempt, tried only when neither side anchor was found: look for a placed piece
        ' that triangle9_5 was dropped just above.
        If trg1 = 0 And trg2 = 0 Then
            For opg = 1 To 61
                For opb = 2 To 6 Step 2
                    triangle = "triangle" & opg & "_" & opb
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "h" key reads the anchor's edge that faces upward toward
                                ' this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target spot is 53 px above the anchor at the same Left,
                                ' within 10 px on each axis. For example, with the anchor at Top
                                ' 200 and a drop at Top 150, the value 150 - 200 + 53 = 3 is
                                ' within range, so the piece snaps to Top 147.
                                If triangle9_5.Top - ctrl.Top + 53 <= 10 And triangle9_5.Top - ctrl.Top + 53 >= -10 And triangle9_5.Left - ctrl.Left <= 10 And triangle9_5.Left - ctrl.Left >= -10 Then

                                    ' This edge accepts colour codes 2 and 4. Its value becomes
                                    ' chiffre2h, which is paired with this piece's bottom value
                                    ' chiffre1b in row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping places the piece exactly 53 px above the
                                        ' anchor, so the exact-equality side checks that follow
                                        ' can line up.
                                        triangle9_5.Top = ctrl.Top - 53
                                        triangle9_5.Left = ctrl.Left
                                        triangle9_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With a bottom anchor, look for a placed piece exactly 30 px to the left. Its "d"
            ' edge must have colour code 3 or 4, and its value becomes chiffre3d.
            If trg3 = 1 Then
                For opd = 1 To 61
                    For opdg = 2 To 6 Step 2
                        triangle2 = "triangle" & opd & "_" & opdg
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_5.Left - 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' The piece is re-enabled on rejection here, because
                                            ' it was disabled when it snapped above the anchor.
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Look for a placed piece exactly 30 px to the right. Its "g" colour must be 1 or 4,
            ' and a match stores a value in chiffre3g and sets trd3.
            If trg3 = 1 Then
                For ophb = 1 To 61
                    For ophg = 2 To 6 Step 2
                        triangle3 = "triangle" & ophb & "_" & ophg
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle9_5.Left + 30 = ctrl3.Left And triangle9_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same occupancy check, now run for the bottom-anchor placement.
            For opv = 1 To 61
                For opvb = 1 To 5 Step 2
                    triangle4 = "triangle" & opv & "_" & opvb
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                    triangle9_5.Enabled = True
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    triangle9_5.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' Exercise for a bottom anchor. Row 1 pairs chiffre2h with chiffre1b, and row 2 pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value is put first for subtraction so the result is never
                    ' negative.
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

                ' Row 2 is filled only when trd3 is 1.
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
                ' Row 3 is filled only when trh3 is 1.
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
                ' Missing rows are blanked with "/" and their answer boxes disabled, as in the
                ' other placements.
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
                ' The multiplier labels follow the same rule as in the other placements, with trd3
                ' and trh3 deciding whether rows 2 and 3 get them.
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
        ' The counter rises by one for each successful placement, however many rows the exercise
        ' has. compteur shows the running count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was within tolerance, so the piece returns to triangle9_2's position. Nothing
        ' disabled it on this path, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_5.Top = triangle9_2.Top
            triangle9_5.Left = triangle9_2.Left
        End If
    End Sub

End Class
