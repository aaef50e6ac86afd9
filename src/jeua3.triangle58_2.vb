' Handles the mouse release of the draggable piece triangle58_2 on Panel1 by trying to snap it
' next to a piece that is already placed, which the code marks by disabling the control. Three
' placements are tried in turn: to the right of a placed piece, then to its left, then below it.
' Each later try runs only when the earlier ones found nothing. After a snap, the colour code of
' each touching side is checked through couleur_triangle, and its number is read through
' chiffrage. A calculseul form then opens with one arithmetic row per touching side. A refused
' colour or an overlap sends the piece back to triangle58_1's position, and a successful drop adds
' one to the counter shown in compteur.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The handler works in a fixed order: reset the flags, try one placement, check the extra
    ''' neighbours of the snapped piece, reject any overlap, fill the form, then update the counter
    ''' or send the piece home. Any Exit Sub along the way skips every later step, including the
    ''' form and the counter.
    ''' </summary>
    Private Sub triangle58_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_2.MouseUpEvent
        ' A right click hides this piece and shows triangle58_3 in front of it. The snap checks
        ' below do not run after this swap, so they do not measure triangle58_2 while it is hidden.
        If e.button = 2 Then
            triangle58_2.Visible = False
            triangle58_3.Visible = True
            triangle58_3.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. A release with any other button except 2
        ' still runs the snap checks, with the flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they keep their values between
        ' drops. Without this reset, a trg1 left at 1 by an earlier drop would stop the second and
        ' third tries from running. A stale trd or trh value would also add rows to the wrong
        ' form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' At most one of these three forms is created per drop. modele needs trg1 = 1, modele2
        ' needs trg1 = 0 and trg2 = 1, and modele3 needs both of those to be 0 and trg3 = 1.
        Dim modele As calculseul
        Dim modele2 As calculseul
        Dim modele3 As calculseul
        ' These are this piece's own numbers: 1 for its g side, 8 for its d side and 1 for its h
        ' side. Each row of the form pairs one of them with the number a neighbour shows on the
        ' side that touches it.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1h = 1

        ' Only odd-suffixed pieces (b = 1, 3, 5) can be snap targets; even-suffixed ones are
        ' checked for overlap further down. Each name is matched by walking all of
        ' Panel1.Controls, so one scan compares 61 × 3 = 183 names against every control.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A target counts only if it is already placed (disabled). Triangle58_2's
                        ' top must also be more than one piece height above socle1's top. A piece
                        ' dropped lower than that never snaps and ends up back at triangle58_1's
                        ' position at the end of the handler.
                        If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". The length 12 only needs
                            ' to be at least what is left of the name. The d suffix selects the
                            ' target's right side, which is the side this piece touches when it
                            ' sits on the right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop must land within ±10 px, on both axes, of the slot 30 px
                            ' right of the target at the target's top. Example: a target at Left
                            ' 100, Top 200, and a drop at Left 137, Top 195 give 137 − 130 = 7 and
                            ' 195 − 200 = −5, so the piece snaps to (130, 200). At Left 141 the
                            ' offset is 11 and the target is skipped.
                            If triangle58_2.Top - ctrl.Top <= 10 And triangle58_2.Top - ctrl.Top >= -10 And triangle58_2.Left - (ctrl.Left + 30) <= 10 And triangle58_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' The target's d side must carry colour code 2 or 4. Any other
                                ' code sends the piece back to triangle58_1 and ends the handler
                                ' before the overlap check, any form and the counter.
                                If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is called right after chiffre is set, and chiffred
                                    ' is read straight away. So the target's d-side number lands
                                    ' in chiffre2d, the first operand of row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle58_2.Top = ctrl.Top
                                    triangle58_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. That is the same
                                    ' state every scan in this handler tests with Enabled = False,
                                    ' so later scans, including the overlap scan, see this piece
                                    ' as placed.
                                    triangle58_2.Enabled = False
                                    ' The scan does not stop after a snap. Any later target within
                                    ' 10 px of the new, snapped position can move the piece again
                                    ' and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' After a right-hand snap, look for a placed piece touching this one's right edge. The
        ' match is exact, with no tolerance, because this piece now sits on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side, its left side, faces this piece's d
                                ' side, whose number is chiffre1d = 8.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle58_2.Left + 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                    ' Codes 3 or 4 are accepted on that g side. On a mismatch the
                                    ' piece, already disabled by the snap, is enabled again and
                                    ' sent home, so it can be dragged once more.
                                    If couleur = 3 Or couleur = 4 Then
                                        Module2.chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of row 2, where it
                                        ' is paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        triangle58_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a placed piece exactly 53 px above this one at the same left. Example: this
        ' piece at Top 253, Left 130 matches a piece at Top 200, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle58_2.Top - 53 = ctrl3.Top And triangle58_2.Left = ctrl3.Left Then
                                    ' Any code from 1 to 4 is accepted on the b side of the piece
                                    ' above, so only codes outside that set send the piece home.
                                    If Module2.couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b becomes the first operand of row 3, paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        triangle58_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '3 On active le cadre donné choisi

        For h = 1 To 61
            ' Overlap check: a placed even-suffixed piece (2, 4, 6) at exactly this spot forbids
            ' the drop. The name test is needed because triangle58_2 has suffix 2 and, once
            ' snapped, is itself disabled at this very spot. This scan runs even when no snap
            ' happened.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                ' On an overlap the piece is enabled and sent home, and the
                                ' handler ends. No form opens and the counter does not change,
                                ' although chiffre values read above stay in their fields.
                                triangle58_2.Enabled = True

                                triangle58_2.Top = triangle58_1.Top
                                triangle58_2.Left = triangle58_1.Left

                                triangle58_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' Build the form for a right-hand snap. Row 1 uses chiffre1, signe1 and chiffre2. Rows 2
        ' and 3 are filled only when trd1 or trh1 found a neighbour.
        If trg1 = 1 Then
            modele = New calculseul
            modele.Show()
            ' Operation codes: 1 adds in a fixed order, 2 subtracts with the larger operand first,
            ' 3 multiplies in a random order, and 4 divides with the larger operand first, shown
            ' with ":". For any other code, row 1 is left as the form sets it up.
            If Module2.operation = 1 Then
                modele.chiffre1.Text = chiffre2d
                modele.chiffre2.Text = chiffre1g
                modele.signe1.Text = "+"
            ElseIf Module2.operation = 2 Then
                ' Putting the larger value first keeps the difference from going below zero.
                ' Example: chiffre2d = 3 and chiffre1g = 1 give "3 - 1". With chiffre2d = 0 the
                ' comparison fails and the row shows "1 - 0".
                If chiffre2d > chiffre1g Then
                    modele.chiffre1.Text = chiffre2d
                    modele.chiffre2.Text = chiffre1g
                Else
                    modele.chiffre1.Text = chiffre1g
                    modele.chiffre2.Text = chiffre2d
                End If

                modele.signe1.Text = "-"

            ElseIf Module2.operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 × Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. Example: Rnd 0.62 gives 2.24, which becomes 2, so the
                ' operands are swapped. Randomize reseeds the generator from the system timer
                ' before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    modele.chiffre1.Text = chiffre2d
                    modele.chiffre2.Text = chiffre1g
                Else
                    modele.chiffre1.Text = chiffre1g
                    modele.chiffre2.Text = chiffre2d
                End If
                modele.signe1.Text = "x"
            ElseIf Module2.operation = 4 Then
                ' For division the larger value goes into chiffre1, to the left of the ":" sign,
                ' and the smaller into chiffre2.
                If chiffre2d > chiffre1g Then
                    modele.chiffre1.Text = chiffre2d
                    modele.chiffre2.Text = chiffre1g
                Else
                    modele.chiffre1.Text = chiffre1g
                    modele.chiffre2.Text = chiffre2d
                End If
                modele.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g number (chiffre3g) with this piece's d number
            ' (chiffre1d = 8).
            If trd1 = 1 Then
                If Module2.operation = 1 Then
                    modele.chiffre3.Text = chiffre3g
                    modele.chiffre4.Text = chiffre1d
                    modele.signe2.Text = "+"
                ElseIf Module2.operation = 2 Then
                    ' The same larger-first rule as in row 1 applies to row 2, for both
                    ' subtraction and division.
                    If chiffre3g > chiffre1d Then
                        modele.chiffre3.Text = chiffre3g
                        modele.chiffre4.Text = chiffre1d
                    Else
                        modele.chiffre3.Text = chiffre1d
                        modele.chiffre4.Text = chiffre3g
                    End If

                    modele.signe2.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    ' Each row makes its own random draw, so the rows of one form can come out in
                    ' different orders.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        modele.chiffre3.Text = chiffre3g
                        modele.chiffre4.Text = chiffre1d
                    Else
                        modele.chiffre3.Text = chiffre1d
                        modele.chiffre4.Text = chiffre3g
                    End If
                    modele.signe2.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        modele.chiffre3.Text = chiffre3g
                        modele.chiffre4.Text = chiffre1d
                    Else
                        modele.chiffre3.Text = chiffre1d
                        modele.chiffre4.Text = chiffre3g
                    End If
                    modele.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the number of the piece above (chiffre4b) with this piece's h number
            ' (chiffre1h = 1).
            If trh1 = 1 Then
                If Module2.operation = 1 Then
                    modele.chiffre5.Text = chiffre4b
                    modele.chiffre6.Text = chiffre1h
                    modele.signe3.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        modele.chiffre5.Text = chiffre4b
                        modele.chiffre6.Text = chiffre1h
                    Else
                        modele.chiffre5.Text = chiffre1h
                        modele.chiffre6.Text = chiffre4b
                    End If

                    modele.signe3.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        modele.chiffre5.Text = chiffre4b
                        modele.chiffre6.Text = chiffre1h
                    Else
                        modele.chiffre5.Text = chiffre1h
                        modele.chiffre6.Text = chiffre4b
                    End If
                    modele.signe3.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        modele.chiffre5.Text = chiffre4b
                        modele.chiffre6.Text = chiffre1h
                    Else
                        modele.chiffre5.Text = chiffre1h
                        modele.chiffre6.Text = chiffre4b
                    End If
                    modele.signe3.Text = ":"
                End If


            End If
            ' A row without a neighbour shows "/" in both operands and in its answer box. The
            ' answer box is also disabled, so the user cannot type into it.
            If trd1 = 0 Then
                modele.chiffre3.Text = "/"
                modele.chiffre4.Text = "/"
                modele.resultat2.Text = "/"
                modele.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                modele.chiffre5.Text = "/"
                modele.chiffre6.Text = "/"
                modele.resultat3.Text = "/"
                modele.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total box is blanked and disabled too. A total is
            ' offered only when at least two rows hold a pair.
            If trd1 = 0 And trh1 = 0 Then
                modele.total.Text = "/"
                modele.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by " x". For example, nombrechiffre = 3 shows "3 x". m1 and m2 are set for
            ' row 1, and m3 to m6 only for the rows that were filled.
            If chiffremultiple = 1 Then
                modele.m1.Text = nombrechiffre & " x"
                modele.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    modele.m3.Text = nombrechiffre & " x"
                    modele.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    modele.m5.Text = nombrechiffre & " x"
                    modele.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' The second try runs only when the right-hand try found nothing. It uses the slot 30 px
        ' to the left of a placed odd-suffixed piece and reads that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: a target at Left 100 gives a slot at 70. A drop at Left
                                ' 62 gives 62 − 70 = −8, inside ±10, so with a matching top the
                                ' piece snaps to Left 70.
                                If triangle58_2.Top - ctrl.Top <= 10 And triangle58_2.Top - ctrl.Top >= -10 And triangle58_2.Left - (ctrl.Left - 30) <= 10 And triangle58_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The target's g side must carry code 3 or 4. Otherwise the
                                    ' piece goes home and the handler ends.
                                    If Module2.couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of row 1 of modele2,
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle58_2.Top = ctrl.Top
                                        triangle58_2.Left = ctrl.Left - 30
                                        triangle58_2.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 records that this drop attached on the left
                                        ' of a piece. Nothing in this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' After a left-hand snap, look for a placed piece exactly 30 px further left at the
            ' same top. Its d side faces this piece's g side, and codes 2 or 4 are accepted there.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle58_2.Left - 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d becomes the first operand of row 2 of
                                            ' modele2, paired with chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            ' The snap had disabled the piece, so a refused
                                            ' neighbour enables it again before sending it home.
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            ' As in the first try, a placed piece exactly 53 px above at the same left supplies
            ' chiffre4b for row 3. Any code from 1 to 4 is accepted.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle58_2.Top - 53 = ctrl3.Top And triangle58_2.Left = ctrl3.Left Then
                                        If Module2.couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '3 On active le cadre donné choisi

            For h = 1 To 61
                ' The overlap scan is repeated here on the position this try produced. On a match
                ' the drop is cancelled in the same way as above.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                    triangle58_2.Enabled = True

                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left

                                    triangle58_2.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' modele2 uses these pairs: row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4b with chiffre1h. The ordering rules for each
            ' operation are the same as for modele.
            If trg2 = 1 Then
                modele2 = New calculseul
                modele2.Show()
                If Module2.operation = 1 Then
                    modele2.chiffre1.Text = chiffre2g
                    modele2.chiffre2.Text = chiffre1d
                    modele2.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        modele2.chiffre1.Text = chiffre2g
                        modele2.chiffre2.Text = chiffre1d
                    Else
                        modele2.chiffre1.Text = chiffre1d
                        modele2.chiffre2.Text = chiffre2g
                    End If

                    modele2.signe1.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    ' This is the same 1-or-2 draw as in the first form, deciding whether the
                    ' operands of this row are swapped.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        modele2.chiffre1.Text = chiffre2g
                        modele2.chiffre2.Text = chiffre1d
                    Else
                        modele2.chiffre1.Text = chiffre1d
                        modele2.chiffre2.Text = chiffre2g
                    End If
                    modele2.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        modele2.chiffre1.Text = chiffre2g
                        modele2.chiffre2.Text = chiffre1d
                    Else
                        modele2.chiffre1.Text = chiffre1d
                        modele2.chiffre2.Text = chiffre2g
                    End If
                    modele2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If Module2.operation = 1 Then
                        modele2.chiffre3.Text = chiffre3d
                        modele2.chiffre4.Text = chiffre1g
                        modele2.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        ' For subtraction, the larger of chiffre3d and chiffre1g goes first, so
                        ' the result is not negative.
                        If chiffre3d > chiffre1g Then
                            modele2.chiffre3.Text = chiffre3d
                            modele2.chiffre4.Text = chiffre1g
                        Else
                            modele2.chiffre3.Text = chiffre1g
                            modele2.chiffre4.Text = chiffre3d
                        End If

                        modele2.signe2.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            modele2.chiffre3.Text = chiffre3d
                            modele2.chiffre4.Text = chiffre1g
                        Else
                            modele2.chiffre3.Text = chiffre1g
                            modele2.chiffre4.Text = chiffre3d
                        End If
                        modele2.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            modele2.chiffre3.Text = chiffre3d
                            modele2.chiffre4.Text = chiffre1g
                        Else
                            modele2.chiffre3.Text = chiffre1g
                            modele2.chiffre4.Text = chiffre3d
                        End If
                        modele2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If Module2.operation = 1 Then
                        modele2.chiffre5.Text = chiffre4b
                        modele2.chiffre6.Text = chiffre1h
                        modele2.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            modele2.chiffre5.Text = chiffre4b
                            modele2.chiffre6.Text = chiffre1h
                        Else
                            modele2.chiffre5.Text = chiffre1h
                            modele2.chiffre6.Text = chiffre4b
                        End If

                        modele2.signe3.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            modele2.chiffre5.Text = chiffre4b
                            modele2.chiffre6.Text = chiffre1h
                        Else
                            modele2.chiffre5.Text = chiffre1h
                            modele2.chiffre6.Text = chiffre4b
                        End If
                        modele2.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            modele2.chiffre5.Text = chiffre4b
                            modele2.chiffre6.Text = chiffre1h
                        Else
                            modele2.chiffre5.Text = chiffre1h
                            modele2.chiffre6.Text = chiffre4b
                        End If
                        modele2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked with "/" and their answer boxes disabled,
                ' as in the first form.
                If trd2 = 0 Then
                    modele2.chiffre3.Text = "/"
                    modele2.chiffre4.Text = "/"
                    modele2.resultat2.Text = "/"
                    modele2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    modele2.chiffre5.Text = "/"
                    modele2.chiffre6.Text = "/"
                    modele2.resultat3.Text = "/"
                    modele2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    modele2.total.Text = "/"
                    modele2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in the first form: m1 and m2 for
                ' row 1, the others only for filled rows.
                If chiffremultiple = 1 Then
                    modele2.m1.Text = nombrechiffre & " x"
                    modele2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        modele2.m3.Text = nombrechiffre & " x"
                        modele2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        modele2.m5.Text = nombrechiffre & " x"
                        modele2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If
        ' The third try runs only when neither side snap worked. It uses the slot 53 px below a
        ' placed odd-suffixed piece, at the same left, within ±10 px.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The b suffix selects the target's horizontal side, which touches
                                ' this piece when it sits underneath.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: a target at Top 200, Left 100 gives the slot (100,
                                ' 253). A drop at Left 96, Top 260 gives 260 − 200 − 53 = 7 and 96
                                ' − 100 = −4, so the piece snaps to (100, 253).
                                If triangle58_2.Top - ctrl.Top - 53 <= 10 And triangle58_2.Top - ctrl.Top - 53 >= -10 And triangle58_2.Left - ctrl.Left <= 10 And triangle58_2.Left - ctrl.Left >= -10 Then
                                    ' Any code from 1 to 4 on the target's b side is accepted.
                                    ' Only other codes send the piece home.
                                    If Module2.couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre2b becomes the first operand of row 1 of modele3,
                                        ' paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle58_2.Top = ctrl.Top + 53
                                        triangle58_2.Left = ctrl.Left
                                        triangle58_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Below a piece, the left neighbour is found exactly 30 px to the left at the same
            ' top. Its d side must carry code 2 or 4, and its number fills row 2 as chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle58_2.Left - 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this try, row 3 comes from a right neighbour exactly 30 px to the right instead
            ' of a piece above. That neighbour's g side must carry code 3 or 4, and its number
            ' becomes chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle58_2.Left + 30 = ctrl3.Left And triangle58_2.Top = ctrl3.Top Then
                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '3 On active le cadre donné choisi

            For h = 1 To 61
                ' Overlap scan for the position below a piece; a match cancels the drop.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                    triangle58_2.Enabled = True

                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left

                                    triangle58_2.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' modele3 uses these pairs: row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then
                modele3 = New calculseul
                modele3.Show()
                If Module2.operation = 1 Then
                    modele3.chiffre1.Text = chiffre2b
                    modele3.chiffre2.Text = chiffre1h
                    modele3.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        modele3.chiffre1.Text = chiffre2b
                        modele3.chiffre2.Text = chiffre1h
                    Else
                        modele3.chiffre1.Text = chiffre1h
                        modele3.chiffre2.Text = chiffre2b
                    End If

                    modele3.signe1.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    ' Row 1 of modele3 makes its own draw. A result of 2 puts chiffre1h first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        modele3.chiffre1.Text = chiffre2b
                        modele3.chiffre2.Text = chiffre1h
                    Else
                        modele3.chiffre1.Text = chiffre1h
                        modele3.chiffre2.Text = chiffre2b
                    End If
                    modele3.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        modele3.chiffre1.Text = chiffre2b
                        modele3.chiffre2.Text = chiffre1h
                    Else
                        modele3.chiffre1.Text = chiffre1h
                        modele3.chiffre2.Text = chiffre2b
                    End If
                    modele3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If Module2.operation = 1 Then
                        modele3.chiffre3.Text = chiffre3d
                        modele3.chiffre4.Text = chiffre1g
                        modele3.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            modele3.chiffre3.Text = chiffre3d
                            modele3.chiffre4.Text = chiffre1g
                        Else
                            modele3.chiffre3.Text = chiffre1g
                            modele3.chiffre4.Text = chiffre3d
                        End If

                        modele3.signe2.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        ' Row 2's draw is independent of row 1's, so the two rows can be ordered
                        ' differently.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            modele3.chiffre3.Text = chiffre3d
                            modele3.chiffre4.Text = chiffre1g
                        Else
                            modele3.chiffre3.Text = chiffre1g
                            modele3.chiffre4.Text = chiffre3d
                        End If
                        modele3.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            modele3.chiffre3.Text = chiffre3d
                            modele3.chiffre4.Text = chiffre1g
                        Else
                            modele3.chiffre3.Text = chiffre1g
                            modele3.chiffre4.Text = chiffre3d
                        End If
                        modele3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If Module2.operation = 1 Then
                        modele3.chiffre5.Text = chiffre4g
                        modele3.chiffre6.Text = chiffre1d
                        modele3.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        ' For subtraction and division in row 3, the larger of chiffre4g and
                        ' chiffre1d takes the chiffre5 position.
                        If chiffre4g > chiffre1d Then
                            modele3.chiffre5.Text = chiffre4g
                            modele3.chiffre6.Text = chiffre1d
                        Else
                            modele3.chiffre5.Text = chiffre1d
                            modele3.chiffre6.Text = chiffre4g
                        End If

                        modele3.signe3.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        ' Row 3 makes its own 1-or-2 draw for multiplication order.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            modele3.chiffre5.Text = chiffre4g
                            modele3.chiffre6.Text = chiffre1d
                        Else
                            modele3.chiffre5.Text = chiffre1d
                            modele3.chiffre6.Text = chiffre4g
                        End If
                        modele3.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            modele3.chiffre5.Text = chiffre4g
                            modele3.chiffre6.Text = chiffre1d
                        Else
                            modele3.chiffre5.Text = chiffre1d
                            modele3.chiffre6.Text = chiffre4g
                        End If
                        modele3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their answer boxes disabled. With both extra rows
                ' missing, the total is disabled as well.
                If trd3 = 0 Then
                    modele3.chiffre3.Text = "/"
                    modele3.chiffre4.Text = "/"
                    modele3.resultat2.Text = "/"
                    modele3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    modele3.chiffre5.Text = "/"
                    modele3.chiffre6.Text = "/"
                    modele3.resultat3.Text = "/"
                    modele3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    modele3.total.Text = "/"
                    modele3.total.Enabled = False
                End If
                ' When chiffremultiple is 1, the labels "nombrechiffre x" are applied to row 1 and
                ' to any filled extra row.
                If chiffremultiple = 1 Then
                    modele3.m1.Text = nombrechiffre & " x"
                    modele3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        modele3.m3.Text = nombrechiffre & " x"
                        modele3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        modele3.m5.Text = nombrechiffre & " x"
                        modele3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If
        ' No try snapped, so the piece returns to triangle58_1's position. It is still enabled
        ' here, because Enabled = False is only set together with a trg flag, and every refusal
        ' after a snap has already exited.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_2.Top = triangle58_1.Top
            triangle58_2.Left = triangle58_1.Left
        End If
        ' Only a drop that survived the colour and overlap checks reaches this point with a flag
        ' set. It adds one to compteurtriangle and shows the new count in compteur. For example, a
        ' count of 4 becomes 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
