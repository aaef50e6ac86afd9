' Handles releasing the mouse on the triangle19_5 piece on the form jeua3: it snaps the piece
' beside an already placed piece, checks the colours of the touching edges, and opens a calculseul
' window of arithmetic rows built from the numbers on the matching sides. Three placements are
' tried in a fixed order: to the right of a placed piece, to its left, then above it. Each
' placement that succeeds then looks for more neighbours at the exact snapped offsets and rejects
' the drop if another odd-numbered piece already sits at the same spot. Every rejected drop sends
' the piece back to triangle19_2's position. Many form-level fields carry the state: the tr*
' flags, the chiffre* numbers, couleur, operation, chiffremultiple and compteurtriangle.
Imports AxTransPicture
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The three placement attempts are exclusive: the left attempt runs only when the right one
    ''' snapped nothing, and the above attempt runs only when neither did. Any Exit Sub before a
    ''' window is built leaves the counter unchanged, so a drop is counted only when it reaches the
    ''' end of the handler with a snap.
    ''' </summary>
    Private Sub triangle19_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_5.MouseUpEvent
        ' The right button (value 2) only swaps this piece for its triangle19_6 counterpart and
        ' brings that one to the front. It exits at once, so no snapping, colour test or window
        ' happens on a right-click.
        If e.button = 2 Then
            triangle19_5.Visible = False
            triangle19_6.Visible = True
            triangle19_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button (value 1) clears the drag flag. Any other button value still falls
        ' through to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every drop so nothing carries over from an earlier drop.
        ' trg1, trg2 and trg3 mean the piece snapped in attempt 1, 2 or 3. trd and trh mean a side
        ' neighbour or a vertical neighbour was then found for that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's left, right and bottom sides. Each one is
        ' paired with the number read from a neighbouring piece to form one calculation row.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 9
        ' Scans the names triangle1_2 through triangle61_6, using only the even suffixes 2, 4 and
        ' 6. That makes 183 names, and for each name every control in Panel1 is compared by name,
        ' so only controls that actually exist can match.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' For example, a = 19 and b = 2 give the name "triangle19_2".
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A placed piece is one whose Enabled is False, because a successful snap
                        ' disables it. A piece also counts only if its Top lies above socle1.Top
                        ' minus one triangle height, which excludes pieces resting at or near that
                        ' base.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 returns the
                            ' suffix. For "triangle19_2" this gives "19_2", and couleur1 becomes
                            ' "coul19_2d", the key for that piece's right edge that
                            ' couleur_triangle is called with.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Checks whether the drop lies within 10 px of the spot just right of
                            ' ctrl, that is (ctrl.Left + 30, ctrl.Top). Example: ctrl at Left 100,
                            ' Top 200, and this piece dropped at Left 135, Top 195, give 135 - 130
                            ' = 5 and 195 - 200 = -5, both inside ±10.
                            If triangle19_5.Top - ctrl.Top <= 10 And triangle19_5.Top - ctrl.Top >= -10 And triangle19_5.Left - (ctrl.Left + 30) <= 10 And triangle19_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 3 or 4 on the placed piece's right edge are
                                ' accepted here. Any other value inside the snap range rejects the
                                ' whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' The number key is built the same way as the colour key.
                                    ' chiffrage is called with it, and chiffred is then copied
                                    ' into chiffre2d for the first calculation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' and overlap checks below compare positions with strict
                                    ' equality, not with the ±10 tolerance.
                                    triangle19_5.Top = ctrl.Top
                                    triangle19_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so scans run by
                                    ' other pieces' handlers treat it as a fixed neighbour.
                                    triangle19_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle19_2's
                                    ' position. It exits before any window or counter update.
                                    ' Enabled is not touched here because this branch runs before
                                    ' the piece was disabled.
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, this step looks for a placed piece directly to the right whose left edge
        ' must carry colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    ' As in the first scan, every candidate name is compared against every control
                    ' in Panel1.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact match: the neighbour must sit at this piece's
                                ' Left + 30 on the same Top, which is where a snap would have put
                                ' it.
                                If triangle19_5.Left + 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then
                                    ' An accepted neighbour supplies chiffre3g for the second
                                    ' calculation row and sets trd1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap. The piece goes
                                        ' back to triangle19_2's position and is re-enabled,
                                        ' because the snap above had disabled it and it must stay
                                        ' draggable.
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        triangle19_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This step looks for a placed piece exactly 53 px lower in the same column, whose "h"
        ' edge must carry colour 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the vertical spacing used by every vertical snap and check
                                ' in this handler, just as 30 is the horizontal one.
                                If triangle19_5.Top + 53 = ctrl3.Top And triangle19_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared with the second attempt, but each
                                        ' attempt sets it before a row reads it, because the row
                                        ' is filled only when the matching trh flag is 1.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        triangle19_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check uses the odd suffixes 1, 3 and 5, the same family as this piece. A
        ' snap is refused if another placed odd piece already occupies the exact spot.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The piece's own name must be excluded, because after snapping it is
                            ' disabled and would otherwise match its own position.
                            If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then

                                triangle19_5.Enabled = True

                                ' An overlap cancels the drop before the window is built, so the
                                ' counter stays unchanged even though trg1 was set.
                                triangle19_5.Top = triangle19_2.Top
                                triangle19_5.Left = triangle19_2.Left
                                triangle19_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' A calculseul window is built only after the piece is snapped and every neighbour and
        ' overlap check has passed.
        If trg1 = 1 Then
            ' A new calculseul is created and shown on each successful drop, so earlier windows
            ' stay open independently.
            Dim calcul As New calculseul
            calcul.Show()
            'triangle droite gauche

            If operation = 1 Then ' On additionne pour les deux triangles
                ' For addition the operands keep a fixed order: the neighbour's number first, then
                ' this piece's left-side number.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the shown difference is never
                ' negative. Example: chiffre2d = 5 and chiffre1g = 2 give "5 - 2". On a tie, the
                ' else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks a random operand order for multiplication.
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
                ' Division orders its operands the same way as subtraction, larger first. The row
                ' is only labelled with ":".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            'triangle droite droite
            If trd1 = 1 Then
                ' The second row pairs the right neighbour's number with this piece's right-side
                ' number and follows the same four operation rules.
                If operation = 1 Then ' On additionne pour les deux triangles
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
            ' The third row pairs the vertical neighbour's number with this piece's bottom number,
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then ' On additionne pour les deux triangles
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
            ' A missing side neighbour turns row 2 into "/" placeholders and disables its answer
            ' box, so only real rows can be answered.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' A missing vertical neighbour does the same for row 3.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With only row 1 present, the total box is also filled with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of each active row is prefixed by a label
            ' holding nombrechiffre followed by " x". Rows that were filled with "/" get no
            ' labels.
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

        ' The second attempt runs only if nothing snapped on the right. It tries the spot just
        ' left of a placed piece.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is (ctrl.Left - 30, ctrl.Top). Example: ctrl.Left 100
                                ' makes the target Left 70, so a drop at Left 63 gives 63 - 70 =
                                ' -7 and is accepted.
                                If triangle19_5.Top - ctrl.Top <= 10 And triangle19_5.Top - ctrl.Top >= -10 And triangle19_5.Left - (ctrl.Left - 30) <= 10 And triangle19_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The placed piece's left edge ("g" key) must have colour 1 or
                                    ' 4. Otherwise the drop is rejected and the piece goes home.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_5.Top = ctrl.Top
                                        triangle19_5.Left = ctrl.Left - 30
                                        triangle19_5.Enabled = False
                                        trg2 = 1
                                        ' gauche records that this piece was placed through the
                                        ' left-side attempt. Nothing else in this handler reads
                                        ' it.
                                        gauche = 1
                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left snap, this step looks for a neighbour exactly 30 px further left, whose
            ' right edge needs colour 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' An exact position match is required here too, as in the
                                    ' first attempt's neighbour check.
                                    If triangle19_5.Left - 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch here undoes the snap: the piece goes back
                                            ' to triangle19_2's position and is re-enabled.
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' The vertical neighbour check is the same as in the first attempt: 53 px lower in the
            ' same column, colour 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle19_5.Top + 53 = ctrl3.Top And triangle19_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap refusal as before: any other placed odd-suffix piece at the
            ' exact spot cancels the drop without a window.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then

                                    triangle19_5.Enabled = True

                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    triangle19_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here the roles of the sides are swapped. Row 1 pairs the right-hand piece's left
            ' number with this piece's right number, chiffre1d.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                'triangle gauche droite
                If operation = 1 Then ' On additionne pour les deux triangles
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in the first attempt, the larger value is placed first for subtraction,
                    ' and a tie puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The order of the two operands is chosen at random for multiplication, as in
                    ' the first attempt.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                'triangle Gauche gauche
                If trd2 = 1 Then
                    If operation = 1 Then ' On additionne pour les deux triangles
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 is built the same way as in the first attempt, from chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then ' On additionne pour les deux triangles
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Any row with no neighbour is replaced by "/" and its answer box is disabled.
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

                ' The multiplier labels are applied only to rows that hold real operands, as in
                ' the first window.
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
        ' The third attempt runs only if both side attempts snapped nothing. It tries to place the
        ' piece directly above a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 is near zero when Top is about ctrl.Top -
                                ' 53. Example: ctrl.Top 200 and a drop at Top 150 give 150 - 200 +
                                ' 53 = 3, which is within ±10. The Left values must also be within
                                ' 10 px of each other.
                                If triangle19_5.Top - ctrl.Top + 53 <= 10 And triangle19_5.Top - ctrl.Top + 53 >= -10 And triangle19_5.Left - ctrl.Left <= 10 And triangle19_5.Left - ctrl.Left >= -10 Then
                                    ' The lower piece's "h" edge must carry colour 2 or 4 for the
                                    ' piece to sit above it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps exactly 53 px above the lower piece in
                                        ' the same column.
                                        triangle19_5.Top = ctrl.Top - 53
                                        triangle19_5.Left = ctrl.Left
                                        triangle19_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This step looks for a placed piece 30 px to the left whose right edge has colour 3
            ' or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' An exact offset is required, because every placed piece sits
                                    ' on the snapped 30 px grid.
                                    If triangle19_5.Left - 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatch undoes the upward snap: the piece returns
                                            ' home and becomes draggable again.
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This step looks for a placed piece 30 px to the right whose left edge has colour 1
            ' or 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Matching uses the exact Left + 30 offset on the same Top.
                                    If triangle19_5.Left + 30 = ctrl3.Left And triangle19_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' A rejection here also re-enables the piece, because
                                            ' the upward snap had disabled it.
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap refusal is applied before the third window is built.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then

                                    triangle19_5.Enabled = True

                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    triangle19_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This window's first row pairs the lower piece's number with this piece's bottom
            ' number.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                'triangle haut gauche
                If operation = 1 Then ' On additionne pour les deux triangles
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction again places the larger number first, with a tie putting
                    ' chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The order for multiplication is chosen at random, with 1 and 2 as the only
                    ' possible outcomes.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                'triangle Haut droite
                If trd3 = 1 Then
                    ' Row 2 here uses chiffre3d with this piece's left number and follows the same
                    ' operation rules.
                    If operation = 1 Then ' On additionne pour les deux triangles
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 is filled only when trh3 is 1. Otherwise the "/" block below disables it.
                If trh3 = 1 Then
                    If operation = 1 Then ' On additionne pour les deux triangles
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 2 becomes "/" and its answer box is disabled when no side neighbour was
                ' recorded.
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
                ' With neither extra row present, the total box is shown as "/" and disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The multiplier prefixes are applied as in the other windows, only to the active
                ' rows.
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

        ' The counter rises by exactly one per drop that snapped in any attempt and passed every
        ' check, since every rejection exits earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' If no attempt snapped, the drop was not near any eligible placed piece, so the piece is
        ' returned to triangle19_2's position and stays enabled for another try.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_5.Top = triangle19_2.Top
            triangle19_5.Left = triangle19_2.Left
        End If
    End Sub


End Class
