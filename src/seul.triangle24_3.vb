' Handles the mouse release on the draggable tile triangle24_3. It decides whether the tile snaps
' next to a tile already fixed on Panel1, and if it does, it builds an arithmetic exercise from
' the edge numbers that meet. A fixed tile is recognised by its name pattern triangle<n>_<k> and
' by being disabled. Each candidate's edge colour and edge number pass through the shared fields
' couleur1 and chiffre, are worked on by couleur_triangle and chiffrage, and are read back through
' couleur and chiffred, chiffreg or chiffreh. A later direction is tried only when no earlier one
' found a candidate in range. After a snap the remaining neighbours are checked and overlaps are
' rejected, then a calculseul window is filled with one to three number pairs according to
' operation.
Imports System.Media
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'gauche droite deplacement vertical
    Private Sub triangle24_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_3.MouseUpEvent
        ' On release the tile is tried right of, then left of, then above a placed tile. A match
        ' with fitting colours snaps it, opens a calculseul window and counts it. Anything else
        ' sends it back to triangle24_2's position. The right button also hides this tile and brings
        ' triangle24_4 to the front, and the checks below do not run after a right release.
        If (e.button = 2) Then
            ' Swapping visibility leaves triangle24_3 where it is. The flags and counters below
            ' are not reset on this path, so the shared fields keep the values from the previous
            ' release.
            triangle24_3.Visible = False
            triangle24_4.Visible = True
            triangle24_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any other button except the right
        ' one still reaches the placement checks, with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False

        ' These flags are shared with the rest of the form, so they are zeroed on every release;
        ' otherwise a snap from an earlier drop would make the later trg branches fire again.
        ' trg1, trg2 and trg3 record which first neighbour snapped (right, left, top), and the trd
        ' and trh flags record extra neighbours found after the snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge numbers. chiffre1g is always paired with a neighbour's
        ' right-edge value, chiffre1d with a left-edge value, and chiffre1b with a top-edge value.
        chiffre1g = 6
        chiffre1d = 4
        chiffre1b = 9

        ' The scan builds the names triangle1_2 up to triangle61_6 from even suffixes only, so
        ' triangle24_3 never appears as its own candidate. That makes 183 names, each matched
        ' against every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Matching is by Name alone, so a tile takes part only if it sits directly in
                ' Panel1.Controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a tile already fixed on the board. The Top bound skips
                        ' tiles lying within one tile height of socle1's top. For example, with
                        ' socle1.Top at 500 and triangle1_1.Height at 50, only tiles whose Top is
                        ' under 450 count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle5_2 gives coul5_2d. couleur1 is set before couleur_triangle
                            ' runs and couleur is tested after it, so that call must stay between
                            ' the two.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap zone is the spot 30 px right of the candidate, with a 10 px
                            ' inclusive tolerance on both axes. Example: a candidate at Left 200,
                            ' Top 100 and a drop at Left 236, Top 95 give 236 - 230 = 6 and 95 -
                            ' 100 = -5, both in range, so the tile moves to Left 230, Top 100.
                            If (triangle24_3.Top - ctrl.Top <= 10 And triangle24_3.Top - ctrl.Top >= -10 And triangle24_3.Left - (ctrl.Left + 30) <= 10 And triangle24_3.Left - (ctrl.Left + 30) >= -10) = True Then
                                'triangle droit "
                                If (couleur = 1 Or couleur = 4) = True Then
                                    ' chiffre must hold the same coulN_Kd name before chiffrage
                                    ' runs. The value read back as chiffred is copied to chiffre2d
                                    ' at once, so later chiffrage calls cannot replace the number
                                    ' used in row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle24_3.Top = ctrl.Top
                                    triangle24_3.Left = ctrl.Left + 30
                                    ' Disabling puts the tile in the same fixed state the scans
                                    ' look for on other tiles. The loop is not left here, so a
                                    ' further candidate in range is still tested and can move the
                                    ' tile again or send it back.
                                    triangle24_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the tile returns to triangle24_2's
                                    ' coordinates and the release ends before any flag, counter or
                                    ' window is touched.
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' With the tile fixed, its right-hand neighbour is found by exact coordinates, with no
        ' tolerance. Exact equality works because the snap above set Left and Top from a placed
        ' tile's own values.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Neighbour checks test only Enabled, without the socle1 bound used
                            ' when choosing the first candidate.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: with the tile snapped to Left 230, Top 100, only a
                                ' fixed tile at exactly Left 260, Top 100 qualifies, and its
                                ' left-edge colour must be 2 or 4.
                                If (triangle24_3.Left + 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top) = True Then
                                    'triangle droit "
                                    If (couleur = 2 Or couleur = 4) = True Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g later faces chiffre1d in row two of the
                                        ' calculseul window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection comes after the tile was snapped and
                                        ' disabled, so Enabled is set back to True along with the
                                        ' position. Otherwise later scans would treat the returned
                                        ' tile as placed.
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        triangle24_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Next comes the tile below: one fixed exactly 53 px lower at the same Left. Its top edge
        ' ("h", colour 3 or 4) meets this tile's bottom-edge number chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Example: a tile at Top 100 matches a fixed tile at Top 153 with
                                ' the same Left.
                                If (triangle24_3.Top + 53 = ctrl3.Top And triangle24_3.Left = ctrl3.Left) = True Then
                                    'triangle haut "
                                    If (couleur = 3 Or couleur = 4) = True Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        triangle24_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' The overlap check covers odd suffixes 1, 3 and 5, the group that contains triangle24_3.
        ' A fixed tile at exactly the same Top and Left means the spot is taken. This check runs
        ' whether or not trg1 was set.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle24_3 is itself disabled
                            ' after a snap; without it the tile would match its own position and
                            ' be sent back every time.
                            If (triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3") = True Then
                                'triangle quelconque"
                                triangle24_3.Enabled = True
                                triangle24_3.Top = triangle24_2.Top
                                triangle24_3.Left = triangle24_2.Left
                                triangle24_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' The window opens only when the right-side snap succeeded and no later check exited.
        ' Timer2 is started and valide is set in the same step.
        If trg1 = 1 Then
            ' A new calculseul form is created for each successful drop. Show is non-modal, so
            ' this handler keeps running and fills the labels after the window is already on
            ' screen.
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign for every row: 1 adds, 2 subtracts, 3 multiplies, 4
            ' divides. Row one pairs the neighbour's right-edge number chiffre2d with chiffre1g.
            ' Any other operation value leaves row one's numbers and sign unset.
            If (operation = 1) = True Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf (operation = 2) = True Then
                ' For subtraction the larger value goes first, so the answer is not negative. With
                ' chiffre2d = 3 and chiffre1g = 6 the row reads 6 - 3. When the values are equal
                ' the Else branch runs, which gives the same row.
                If (chiffre2d > chiffre1g) = True Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf (operation = 3) = True Then
                ' Order does not change a product, so the operands are shuffled. Rnd returns a
                ' value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds. Randomize
                ' reseeds from the system timer on every call.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If (mul = 1) = True Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf (operation = 4) = True Then
                ' Division also puts the larger value first; for example, 8 and 2 give 8 : 2
                ' whichever side each came from.
                If (chiffre2d > chiffre1g) = True Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two exists only when a neighbour was found at the tile's right side. It follows
            ' the same per-operation ordering, using chiffre3g and chiffre1d.
            If (trd1 = 1) = True Then
                If (operation = 1) = True Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf (operation = 2) = True Then
                    If (chiffre3g > chiffre1d) = True Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf (operation = 3) = True Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If (mul = 1) = True Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf (operation = 4) = True Then
                    If (chiffre3g > chiffre1d) = True Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's top-edge number chiffre4h with chiffre1b,
            ' under the same rules.
            If (trh1 = 1) = True Then
                If (operation = 1) = True Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf (operation = 2) = True Then
                    If (chiffre4h > chiffre1b) = True Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf (operation = 3) = True Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If (mul = 1) = True Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf (operation = 4) = True Then
                    If (chiffre4h > chiffre1b) = True Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If

            End If
            ' Rows without a neighbour are filled with "/" and their answer box is disabled, so
            ' only rows with real pairs can be answered.
            If (trd1 = 0) = True Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False

            End If
            If (trh1 = 0) = True Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With only row one present there is nothing to add up, so the total box is blanked
            ' and disabled as well.
            If (trd1 = 0 And trh1 = 0) = True Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operands of each active row get a nombrechiffre & "
            ' x" prefix; for example, nombrechiffre 3 shows "3 x". m3 to m6 are set only for rows
            ' that exist.
            If (chiffremultiple = 1) = True Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If (trd1 = 1) = True Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If (trh1 = 1) = True Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The left-side attempt runs only if the right-side scan found no candidate in range,
        ' because a colour mismatch there already ended the release.
        If trg1 = 0 Then
            '**************Gauche
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The target spot is 30 px left of the candidate, again with ±10
                                ' px tolerance. Example: a candidate at Left 200 and a drop at
                                ' Left 172 give 172 - 170 = 2, so the tile snaps to Left 170.
                                If (triangle24_3.Top - ctrl.Top <= 10 And triangle24_3.Top - ctrl.Top >= -10 And triangle24_3.Left - (ctrl.Left - 30) <= 10 And triangle24_3.Left - (ctrl.Left - 30) >= -10) = True Then
                                    'triangle gauche "
                                    If (couleur = 2 Or couleur = 4) = True Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle24_3.Top = ctrl.Top
                                        triangle24_3.Left = ctrl.Left - 30
                                        triangle24_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-side path, and this
                                        ' handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' After a left snap, the tile's own left neighbour is looked for 30 px further left,
            ' which is 60 px left of the tile it snapped to. That neighbour's right edge ("d",
            ' colour 1 or 4) meets chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle24_3.Left - 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top) = True Then
                                        'triangle droit "
                                        If (couleur = 1 Or couleur = 4) = True Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The tile below is tested the same way as on the right-side path and fills chiffre4h
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If (triangle24_3.Top + 53 = ctrl3.Top And triangle24_3.Left = ctrl3.Left) = True Then
                                        'triangle haut "
                                        If (couleur = 3 Or couleur = 4) = True Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This is the same overlap rule as before. It sits after the neighbour checks and
            ' before the window, so an occupied spot never opens one.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3") = True Then
                                    'triangle quelconque"
                                    triangle24_3.Enabled = True
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left
                                    triangle24_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' For a left snap, row one pairs chiffre2g with chiffre1d, row two pairs chiffre3d
            ' with chiffre1g, and row three pairs chiffre4h with chiffre1b. The per-operation
            ' ordering rules are unchanged.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If (operation = 1) = True Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf (operation = 2) = True Then
                    If (chiffre2g > chiffre1d) = True Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf (operation = 3) = True Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If (mul = 1) = True Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf (operation = 4) = True Then
                    If (chiffre2g > chiffre1d) = True Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                If (trd2 = 1) = True Then
                    If (operation = 1) = True Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf (operation = 2) = True Then
                        If (chiffre3d > chiffre1g) = True Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf (operation = 3) = True Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If (mul = 1) = True Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf (operation = 4) = True Then
                        If (chiffre3d > chiffre1g) = True Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If (trh2 = 1) = True Then
                    If (operation = 1) = True Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf (operation = 2) = True Then
                        If (chiffre4h > chiffre1b) = True Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf (operation = 3) = True Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If (mul = 1) = True Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf (operation = 4) = True Then
                        If (chiffre4h > chiffre1b) = True Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If
                If (trd2 = 0) = True Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If
                If (trh2 = 0) = True Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If (trd2 = 0 And trh2 = 0) = True Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' Multiplier prefixes follow the same rule as on the right-side path, keyed on
                ' trd2 and trh2.
                If (chiffremultiple = 1) = True Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If (trd2 = 1) = True Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh2 = 1) = True Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' The top attempt runs only when neither side scan found a candidate. Both flags are
        ' tested because a right snap leaves trg2 at 0.
        If trg1 = 0 And trg2 = 0 Then
            '*********************haut
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Here the tile should sit 53 px above the candidate, and adding
                                ' 53 compares the drop against that spot. Example: a candidate at
                                ' Top 300 and a drop at Top 250 give 250 - 300 + 53 = 3, inside
                                ' the band, so the tile snaps to Top 247 at the candidate's Left.
                                If (triangle24_3.Top - ctrl.Top + 53 <= 10 And triangle24_3.Top - ctrl.Top + 53 >= -10 And triangle24_3.Left - ctrl.Left <= 10 And triangle24_3.Left - ctrl.Left >= -10) = True Then
                                    'triangle gauche "
                                    If (couleur = 3 Or couleur = 4) = True Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle24_3.Top = ctrl.Top - 53
                                        triangle24_3.Left = ctrl.Left
                                        triangle24_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' After a top snap, a neighbour 30 px to the left is checked. Its right-edge number
            ' goes to chiffre3d for row two.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle24_3.Left - 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top) = True Then
                                        'triangle droit "
                                        If (couleur = 1 Or couleur = 4) = True Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' A neighbour 30 px to the right is checked next. Its left edge must be colour 2 or 4,
            ' and on a match trd3 is set.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle24_3.Left + 30 = ctrl3.Left And triangle24_3.Top = ctrl3.Top) = True Then
                                        'triangle haut "
                                        If (couleur = 2 Or couleur = 4) = True Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' The overlap rule runs again after the neighbour checks, so a taken spot is rejected
            ' before any window opens.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3") = True Then
                                    'triangle quelconque"
                                    triangle24_3.Enabled = True
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left
                                    triangle24_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' For a top snap, row one pairs chiffre2h with chiffre1b, and row two, when trd3 is 1,
            ' pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If (operation = 1) = True Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf (operation = 2) = True Then
                    If (chiffre2h > chiffre1b) = True Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf (operation = 3) = True Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If (mul = 1) = True Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf (operation = 4) = True Then
                    If (chiffre2h > chiffre1b) = True Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                If (trd3 = 1) = True Then
                    If (operation = 1) = True Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf (operation = 2) = True Then
                        If (chiffre3d > chiffre1g) = True Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf (operation = 3) = True Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If (mul = 1) = True Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf (operation = 4) = True Then
                        If (chiffre3d > chiffre1g) = True Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when trh3 is 1, pairing chiffre4h with chiffre1b.
                If (trh3 = 1) = True Then
                    If (operation = 1) = True Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf (operation = 2) = True Then
                        If (chiffre4h > chiffre1b) = True Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf (operation = 3) = True Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If (mul = 1) = True Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf (operation = 4) = True Then
                        If (chiffre4h > chiffre1b) = True Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If
                ' Blanking and disabling follow the same rule as on the other two paths, keyed on
                ' trd3 and trh3.
                If (trd3 = 0) = True Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If
                If (trh3 = 0) = True Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If (trd3 = 0 And trh3 = 0) = True Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If (chiffremultiple = 1) = True Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If (trd3 = 1) = True Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh3 = 1) = True Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' At most one of trg1, trg2 and trg3 is 1 in a release, because each later direction runs
        ' only when the earlier ones stayed 0. Every path that exited early skips this step, so
        ' rejected drops are not counted. compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        'calcul

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No direction snapped, so the tile was never disabled in this release, and moving it
            ' back is all that is needed.
            triangle24_3.Top = triangle24_2.Top
            triangle24_3.Left = triangle24_2.Left

        End If
    End Sub

End Class
