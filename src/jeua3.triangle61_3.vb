' Handles the release of the draggable piece triangle61_3 on a board of triangle controls inside
' Panel1. A right-click swaps it for triangle61_4; any other release tries to snap it beside or
' above a piece that is already placed, if that piece's colour code for the touching side is
' allowed. Three attempts run in a fixed order: dropped to the right of a piece, then to the left,
' then above. Each later attempt runs only if the earlier ones did not snap. After a snap the code
' checks the piece's other edges against exactly adjacent pieces and rejects any overlap with
' pieces named with suffix _1, _3 or _5. It then opens a calculseul form with one arithmetic row
' per matched edge. A rejected or unmatched drop sends the piece back to triangle61_2's position,
' and the stages share their results only through form-level fields such as trg1..trh3 and the
' chiffre values.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle61_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_3.MouseUpEvent
        ' Button 2 is the right button in the ActiveX mouse codes. A right-click places nothing:
        ' it hides this piece, shows triangle61_4 instead and brings it to the front so the other
        ' controls in Panel1 do not cover it, then leaves before any snapping code runs.
        If e.button = 2 Then
            triangle61_3.Visible = False
            triangle61_4.Visible = True
            triangle61_4.BringToFront()
            Exit Sub

        End If

        ' Only the left button (1) clears _mouseDown. Any other button that is not 2 still falls
        ' through to the snapping logic with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If



        ' These placement flags are form-level, so they still hold the previous drop's outcome and
        ' must be zeroed before any pass reads them. trg1/trd1/trh1 belong to the "right of a
        ' piece" attempt, trg2/trd2/trh2 to the "left of a piece" attempt, and trg3/trd3/trh3 to
        ' the "above a piece" attempt. The g flag marks the snap itself; d and h mark a matched
        ' further edge.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own fixed numbers for its g, d and b sides. Each one is the
        ' second operand of a row in the calculseul form; for example, the snap row of the
        ' right-of attempt pairs the neighbour's value with chiffre1g = 5.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 6

        ' First attempt: build every name from triangle1_2 to triangle61_6 with the even suffixes
        ' 2, 4 and 6 (183 names), and for each one walk all of Panel1's controls looking for a
        ' control with that name. A name with no matching control simply finds nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The name comes from both loop counters: a = 12 and b = 4 give "triangle12_4".
                ' Only a control named exactly like this is examined.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled piece counts as placed. Its Top must also be more than
                        ' one triangle1_1 height above socle1's Top, so pieces lying near socle1
                        ' cannot be snapped to.
                        If ctrl.Enabled = False And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then 'triangle qui peut jouer (pas la bonne couleur mais elle peut))
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" becomes "12_4" and couleur1 becomes "coul12_4d".
                            ' couleur1 is set before couleur_triangle is called, and couleur is
                            ' read only after that call, so this order must be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts if the piece lies within 10 px on both axes of the
                            ' spot 30 px right of the placed piece. Example: ctrl at Left 200, Top
                            ' 100 and a drop at Left 236, Top 93 gives 236 - 230 = 6 and 93 - 100
                            ' = -7. Both are inside ±10, so the piece snaps to Left 230, Top 100.
                            If triangle61_3.Top - ctrl.Top <= 10 And triangle61_3.Top - ctrl.Top >= -10 And triangle61_3.Left - (ctrl.Left + 30) <= 10 And triangle61_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 allow this side. Any other code
                                ' rejects the drop immediately, before the left and above attempts
                                ' are tried.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is given the same key as couleur1 before chiffrage
                                    ' runs, and chiffred is read only after that call. The value
                                    ' it yields becomes the neighbour's operand in the first
                                    ' calculseul row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle61_3.Top = ctrl.Top
                                    triangle61_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test every scan here uses to recognise placed pieces.
                                    triangle61_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Every rejection in this method undoes the drop by moving the
                                    ' piece back to triangle61_2's position. Exit Sub then skips
                                    ' all later passes, the calculseul form and the counter.
                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second edge of the right-of attempt: look for a placed piece on the same row whose Left
        ' equals this piece's Left + 30. There is no tolerance here because the snap has already
        ' aligned this piece, so a neighbour even 1 px off is ignored.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle61_3.Left + 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                    ' The neighbour's g entry must be 1 to 4, and it then fills
                                    ' chiffre3g for the second row. Any other code rejects the
                                    ' drop and re-enables the piece, which the snap had disabled,
                                    ' so it can be dragged again.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        triangle61_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge: a placed piece exactly 53 px below at the same Left. Its h entry must be 3
        ' or 4, giving chiffre4h for the third row; any other code rejects the drop the same way.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle61_3.Top + 53 = ctrl3.Top And triangle61_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        triangle61_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-suffixed names (_1, _3, _5). A placed piece at exactly this
        ' piece's Top and Left means the cell is taken, so the drop is undone and the piece
        ' re-enabled.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then 'triangle qui peut jouer (pas la bonne couleur mais elle peut))
                            ' triangle61_3 itself has suffix 3 and may just have been disabled by
                            ' the snap, so its own name is excluded; without that exclusion it
                            ' would always collide with itself.
                            If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And (ctrl4.Name <> "triangle61_3") Then
                                triangle61_3.Enabled = True


                                triangle61_3.Top = triangle61_2.Top
                                triangle61_3.Left = triangle61_2.Left
                                triangle61_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A calculseul window is created and shown only when the right-of snap succeeded, and its
        ' fields are filled after Show. Row 1 pairs chiffre2d with chiffre1g, row 2 pairs
        ' chiffre3g with chiffre1d, and row 3 pairs chiffre4h with chiffre1b.
        If trg1 = 1 Then
            Dim chiffre1 As calculseul = New calculseul
            chiffre1.Show()
            ' operation chooses the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the row's operand and sign fields untouched.
            If operation = 1 Then
                chiffre1.chiffre1.Text = chiffre2d
                chiffre1.chiffre2.Text = chiffre1g
                chiffre1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger operand goes first, so the shown difference is never
                ' negative: chiffre2d = 3 with chiffre1g = 5 shows 5 - 3. On a tie the Else branch
                ' puts chiffre1g first, which shows the same figures.
                If chiffre2d > chiffre1g Then
                    chiffre1.chiffre1.Text = chiffre2d
                    chiffre1.chiffre2.Text = chiffre1g
                Else
                    chiffre1.chiffre1.Text = chiffre1g
                    chiffre1.chiffre2.Text = chiffre2d
                End If
                chiffre1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with about equal chance. That result only decides which factor is shown
                ' first. Randomize reseeds from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    chiffre1.chiffre1.Text = chiffre2d
                    chiffre1.chiffre2.Text = chiffre1g
                Else
                    chiffre1.chiffre1.Text = chiffre1g
                    chiffre1.chiffre2.Text = chiffre2d
                End If
                chiffre1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first, so when both values are positive
                ' the shown quotient is at least 1.
                If chiffre2d > chiffre1g Then
                    chiffre1.chiffre1.Text = chiffre2d
                    chiffre1.chiffre2.Text = chiffre1g
                Else
                    chiffre1.chiffre1.Text = chiffre1g
                    chiffre1.chiffre2.Text = chiffre2d
                End If
                chiffre1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the second edge matched; when it did not, the row is
            ' blanked with "/" further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    chiffre1.chiffre3.Text = chiffre3g
                    chiffre1.chiffre4.Text = chiffre1d
                    chiffre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        chiffre1.chiffre3.Text = chiffre3g
                        chiffre1.chiffre4.Text = chiffre1d
                    Else
                        chiffre1.chiffre3.Text = chiffre1d
                        chiffre1.chiffre4.Text = chiffre3g
                    End If
                    chiffre1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        chiffre1.chiffre3.Text = chiffre3g
                        chiffre1.chiffre4.Text = chiffre1d
                    Else
                        chiffre1.chiffre3.Text = chiffre1d
                        chiffre1.chiffre4.Text = chiffre3g
                    End If
                    chiffre1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        chiffre1.chiffre3.Text = chiffre3g
                        chiffre1.chiffre4.Text = chiffre1d
                    Else
                        chiffre1.chiffre3.Text = chiffre1d
                        chiffre1.chiffre4.Text = chiffre3g
                    End If
                    chiffre1.signe2.Text = ":"
                End If
            End If
            ' Row 3 follows the same pattern, using chiffre4h from the piece below and this
            ' piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    chiffre1.chiffre5.Text = chiffre4h
                    chiffre1.chiffre6.Text = chiffre1b
                    chiffre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        chiffre1.chiffre5.Text = chiffre4h
                        chiffre1.chiffre6.Text = chiffre1b
                    Else
                        chiffre1.chiffre5.Text = chiffre1b
                        chiffre1.chiffre6.Text = chiffre4h
                    End If
                    chiffre1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        chiffre1.chiffre5.Text = chiffre4h
                        chiffre1.chiffre6.Text = chiffre1b
                    Else
                        chiffre1.chiffre5.Text = chiffre1b
                        chiffre1.chiffre6.Text = chiffre4h
                    End If
                    chiffre1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        chiffre1.chiffre5.Text = chiffre4h
                        chiffre1.chiffre6.Text = chiffre1b
                    Else
                        chiffre1.chiffre5.Text = chiffre1b
                        chiffre1.chiffre6.Text = chiffre4h
                    End If
                    chiffre1.signe3.Text = ":"
                End If
            End If
            ' An unmatched row shows "/" in both operands and in its result box. The result box is
            ' also disabled so nothing can be typed into it.
            If trd1 = 0 Then
                chiffre1.chiffre3.Text = "/"
                chiffre1.chiffre4.Text = "/"
                chiffre1.resultat2.Text = "/"
                chiffre1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                chiffre1.chiffre5.Text = "/"
                chiffre1.chiffre6.Text = "/"
                chiffre1.resultat3.Text = "/"
                chiffre1.resultat3.Enabled = False
            End If
            ' When only the snap row is filled there is nothing to add up, so the total box is
            ' blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                chiffre1.total.Text = "/"
                chiffre1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
            ' followed by " x"; for example, nombrechiffre 3 makes m1 read "3 x". Labels of rows
            ' left blank are not touched.
            If chiffremultiple = 1 Then
                chiffre1.m1.Text = nombrechiffre & " x"
                chiffre1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    chiffre1.m3.Text = nombrechiffre & " x"
                    chiffre1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    chiffre1.m5.Text = nombrechiffre & " x"
                    chiffre1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'LES AUTRES TRIANGLES

        If trg1 = 0 Then
            ' Second attempt, reached only when the first did not snap. It runs the same scan but
            ' tests whether the piece was dropped within 10 px of the spot 30 px left of a placed
            ' piece, whose g entry must be 1 to 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then 'triangle qui peut jouer (pas la bonne couleur mais elle peut))
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl.Left 200 and a drop at Left 165 give 165 - 170 =
                                ' -5, which is inside the window, so the piece snaps to Left 170
                                ' on ctrl's Top.
                                If triangle61_3.Top - ctrl.Top <= 10 And triangle61_3.Top - ctrl.Top >= -10 And triangle61_3.Left - (ctrl.Left - 30) <= 10 And triangle61_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'Première couleur Triangle de gauche
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' Snapping moves the piece onto ctrl's row 30 px to its
                                        ' left. Disabling the piece makes the later scans and the
                                        ' overlap check treat it as placed.
                                        triangle61_3.Top = ctrl.Top
                                        triangle61_3.Left = ctrl.Left - 30
                                        triangle61_3.Enabled = False
                                        trg2 = 1
                                        ' gauche records that this drop was placed by the left-of
                                        ' attempt; this method only sets it and never reads it.
                                        gauche = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next



            ' Mirror of the first attempt's second edge: the other side is now a placed piece
            ' whose Left equals this piece's Left - 30. Its d entry must be 2 or 4 and fills
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_3.Left - 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'Deuxieme couleur Triangle de droite
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece below is checked exactly as in the first attempt (53 px down, h entry 3 or
            ' 4), with trh2 as its flag.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle61_3.Top + 53 = ctrl3.Top And triangle61_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then 'Und troicieme couleur trangle du dessous
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap check over odd-suffixed pieces as in the first attempt, again excluding
            ' this piece by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'triangle qui peut jouer (pas la bonne couleur mais elle peut))
                                If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And (ctrl4.Name <> "triangle61_3") Then
                                    triangle61_3.Enabled = True


                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    triangle61_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the left-of attempt swap the sides: row 1 pairs chiffre2g with this piece's
            ' chiffre1d, and row 2 pairs chiffre3d with chiffre1g. Row 3 again pairs chiffre4h
            ' with chiffre1b. The operator and operand order follow the same rules as the first
            ' form.
            If trg2 = 1 Then
                Dim chiffre2 As calculseul = New calculseul
                chiffre2.Show()
                If operation = 1 Then
                    chiffre2.chiffre1.Text = chiffre2g
                    chiffre2.chiffre2.Text = chiffre1d
                    chiffre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        chiffre2.chiffre1.Text = chiffre2g
                        chiffre2.chiffre2.Text = chiffre1d
                    Else
                        chiffre2.chiffre1.Text = chiffre1d
                        chiffre2.chiffre2.Text = chiffre2g
                    End If
                    chiffre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        chiffre2.chiffre1.Text = chiffre2g
                        chiffre2.chiffre2.Text = chiffre1d
                    Else
                        chiffre2.chiffre1.Text = chiffre1d
                        chiffre2.chiffre2.Text = chiffre2g
                    End If
                    chiffre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        chiffre2.chiffre1.Text = chiffre2g
                        chiffre2.chiffre2.Text = chiffre1d
                    Else
                        chiffre2.chiffre1.Text = chiffre1d
                        chiffre2.chiffre2.Text = chiffre2g
                    End If
                    chiffre2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        chiffre2.chiffre3.Text = chiffre3d
                        chiffre2.chiffre4.Text = chiffre1g
                        chiffre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            chiffre2.chiffre3.Text = chiffre3d
                            chiffre2.chiffre4.Text = chiffre1g
                        Else
                            chiffre2.chiffre3.Text = chiffre1g
                            chiffre2.chiffre4.Text = chiffre3d
                        End If
                        chiffre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            chiffre2.chiffre3.Text = chiffre3d
                            chiffre2.chiffre4.Text = chiffre1g
                        Else
                            chiffre2.chiffre3.Text = chiffre1g
                            chiffre2.chiffre4.Text = chiffre3d
                        End If
                        chiffre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            chiffre2.chiffre3.Text = chiffre3d
                            chiffre2.chiffre4.Text = chiffre1g
                        Else
                            chiffre2.chiffre3.Text = chiffre1g
                            chiffre2.chiffre4.Text = chiffre3d
                        End If
                        chiffre2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        chiffre2.chiffre5.Text = chiffre4h
                        chiffre2.chiffre6.Text = chiffre1b
                        chiffre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            chiffre2.chiffre5.Text = chiffre4h
                            chiffre2.chiffre6.Text = chiffre1b
                        Else
                            chiffre2.chiffre5.Text = chiffre1b
                            chiffre2.chiffre6.Text = chiffre4h
                        End If
                        chiffre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            chiffre2.chiffre5.Text = chiffre4h
                            chiffre2.chiffre6.Text = chiffre1b
                        Else
                            chiffre2.chiffre5.Text = chiffre1b
                            chiffre2.chiffre6.Text = chiffre4h
                        End If
                        chiffre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            chiffre2.chiffre5.Text = chiffre4h
                            chiffre2.chiffre6.Text = chiffre1b
                        Else
                            chiffre2.chiffre5.Text = chiffre1b
                            chiffre2.chiffre6.Text = chiffre4h
                        End If
                        chiffre2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and their result boxes disabled, as in the first
                ' form.
                If trd2 = 0 Then
                    chiffre2.chiffre3.Text = "/"
                    chiffre2.chiffre4.Text = "/"
                    chiffre2.resultat2.Text = "/"
                    chiffre2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    chiffre2.chiffre5.Text = "/"
                    chiffre2.chiffre6.Text = "/"
                    chiffre2.resultat3.Text = "/"
                    chiffre2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    chiffre2.total.Text = "/"
                    chiffre2.total.Enabled = False
                End If


                ' Same prefixing with nombrechiffre, applied only to the rows that were filled.
                If chiffremultiple = 1 Then
                    chiffre2.m1.Text = nombrechiffre & " x"
                    chiffre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        chiffre2.m3.Text = nombrechiffre & " x"
                        chiffre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        chiffre2.m5.Text = nombrechiffre & " x"
                        chiffre2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If


        End If


        ' Third attempt, only when neither side attempt snapped: the piece must be dropped within
        ' 10 px of the spot 53 px above a placed piece at the same Left. Example: ctrl.Top 300 and
        ' a drop at Top 250 give 250 - 300 + 53 = 3, which is inside ±10, so the piece snaps to
        ' Top 247.
        If trg1 = 0 And trg2 = 0 Then
            'triangle du haut

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then 'triangle qui peut jouer (pas la bonne couleur mais elle peut))
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle61_3.Top - ctrl.Top + 53 <= 10 And triangle61_3.Top - ctrl.Top + 53 >= -10 And triangle61_3.Left - ctrl.Left <= 10 And triangle61_3.Left - ctrl.Left >= -10 Then
                                    ' The placed piece below must have an h entry of 3 or 4; its
                                    ' value becomes chiffre2h, the first row's operand, which is
                                    ' paired with this piece's chiffre1b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle61_3.Top = ctrl.Top - 53
                                        triangle61_3.Left = ctrl.Left
                                        triangle61_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping above, both sides are checked against exactly adjacent placed pieces.
            ' First comes the piece 30 px to the left, whose d entry (2 or 4) fills chiffre3d;
            ' then, in the next block, the piece 30 px to the right, whose g entry (1 to 4) fills
            ' chiffre3g. Either match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_3.Left - 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'Deuxieme couleur Triangle de droite
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_3.Left + 30 = ctrl3.Left And triangle61_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check over odd-suffixed pieces, with this piece excluded by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'triangle qui peut jouer (pas la bonne couleur mais elle peut))
                                If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And (ctrl4.Name <> "triangle61_3") Then
                                    triangle61_3.Enabled = True


                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    triangle61_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is filled with chiffre2h against chiffre1b in row 1. Row 2 uses chiffre3d
            ' against chiffre1g, gated by trd3, and row 3 uses chiffre4h against chiffre1b, gated
            ' by trh3.
            If trg3 = 1 Then
                Dim chiffre3 As calculseul = New calculseul
                chiffre3.Show()
                If operation = 1 Then
                    chiffre3.chiffre1.Text = chiffre2h
                    chiffre3.chiffre2.Text = chiffre1b
                    chiffre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        chiffre3.chiffre1.Text = chiffre2h
                        chiffre3.chiffre2.Text = chiffre1b
                    Else
                        chiffre3.chiffre1.Text = chiffre1b
                        chiffre3.chiffre2.Text = chiffre2h
                    End If
                    chiffre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        chiffre3.chiffre1.Text = chiffre2h
                        chiffre3.chiffre2.Text = chiffre1b
                    Else
                        chiffre3.chiffre1.Text = chiffre1b
                        chiffre3.chiffre2.Text = chiffre2h
                    End If
                    chiffre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        chiffre3.chiffre1.Text = chiffre2h
                        chiffre3.chiffre2.Text = chiffre1b
                    Else
                        chiffre3.chiffre1.Text = chiffre1b
                        chiffre3.chiffre2.Text = chiffre2h
                    End If
                    chiffre3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        chiffre3.chiffre3.Text = chiffre3d
                        chiffre3.chiffre4.Text = chiffre1g
                        chiffre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            chiffre3.chiffre3.Text = chiffre3d
                            chiffre3.chiffre4.Text = chiffre1g
                        Else
                            chiffre3.chiffre3.Text = chiffre1g
                            chiffre3.chiffre4.Text = chiffre3d
                        End If
                        chiffre3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            chiffre3.chiffre3.Text = chiffre3d
                            chiffre3.chiffre4.Text = chiffre1g
                        Else
                            chiffre3.chiffre3.Text = chiffre1g
                            chiffre3.chiffre4.Text = chiffre3d
                        End If
                        chiffre3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            chiffre3.chiffre3.Text = chiffre3d
                            chiffre3.chiffre4.Text = chiffre1g
                        Else
                            chiffre3.chiffre3.Text = chiffre1g
                            chiffre3.chiffre4.Text = chiffre3d
                        End If
                        chiffre3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        chiffre3.chiffre5.Text = chiffre4h
                        chiffre3.chiffre6.Text = chiffre1b
                        chiffre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            chiffre3.chiffre5.Text = chiffre4h
                            chiffre3.chiffre6.Text = chiffre1b
                        Else
                            chiffre3.chiffre5.Text = chiffre1b
                            chiffre3.chiffre6.Text = chiffre4h
                        End If
                        chiffre3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            chiffre3.chiffre5.Text = chiffre4h
                            chiffre3.chiffre6.Text = chiffre1b
                        Else
                            chiffre3.chiffre5.Text = chiffre1b
                            chiffre3.chiffre6.Text = chiffre4h
                        End If
                        chiffre3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            chiffre3.chiffre5.Text = chiffre4h
                            chiffre3.chiffre6.Text = chiffre1b
                        Else
                            chiffre3.chiffre5.Text = chiffre1b
                            chiffre3.chiffre6.Text = chiffre4h
                        End If
                        chiffre3.signe3.Text = ":"
                    End If
                End If
                ' Rows whose flag is 0 are blanked with "/" and their result boxes disabled, as in
                ' the other two forms.
                If trd3 = 0 Then
                    chiffre3.chiffre3.Text = "/"
                    chiffre3.chiffre4.Text = "/"
                    chiffre3.resultat2.Text = "/"
                    chiffre3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    chiffre3.chiffre5.Text = "/"
                    chiffre3.chiffre6.Text = "/"
                    chiffre3.resultat3.Text = "/"
                    chiffre3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    chiffre3.total.Text = "/"
                    chiffre3.total.Enabled = False
                End If


                ' Same prefixing with nombrechiffre, applied only to the filled rows.
                If chiffremultiple = 1 Then
                    chiffre3.m1.Text = nombrechiffre & " x"
                    chiffre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        chiffre3.m3.Text = nombrechiffre & " x"
                        chiffre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        chiffre3.m5.Text = nombrechiffre & " x"
                        chiffre3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If

        ' A flag can still be set at this point only if the drop snapped and passed every later
        ' check, because each rejection leaves through Exit Sub. The running count
        ' compteurtriangle is then shown as text in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt snapped, the piece returns to triangle61_2's position. It stays enabled,
        ' since no snap branch disabled it during this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_3.Top = triangle61_2.Top
            triangle61_3.Left = triangle61_2.Left
        End If
    End Sub
End Class
