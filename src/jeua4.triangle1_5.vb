' Handles a mouse release on the triangle1_5 tile: a right release swaps it for triangle1_6, and
' any other release tries to snap it beside a placed tile, then opens a calculseul form holding
' one operation per pair of touching sides. Placement is tried in a fixed order: first with a
' placed tile whose suffix is 2, 4 or 6 about 30 px to its left, then one about 30 px to its
' right, then one about 53 px below, each within 10 px, and only if that neighbour's colour for
' the touching side is accepted. Once the tile has snapped, exact-offset scans look for more
' neighbours, and a scan of tiles with suffix 1, 3 or 5 rejects a spot that is already taken.
' Every rejection moves the tile back to triangle1_2's position and ends the handler, while a
' finished placement adds one to compteurtriangle. couleur1 and chiffre are assigned just before
' couleur_triangle() and chiffrage() are called, and couleur, chiffred, chiffreg and chiffreh are
' read just after, so that order of steps must be kept.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle1_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_5.MouseUpEvent
        ' The right button hides this tile and shows triangle1_6 in front, and the method returns.
        ' The snapping logic below does not run for triangle1_5 after a right release.
        If e.button = 2 Then
            triangle1_5.Visible = False
            triangle1_6.Visible = True
            triangle1_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any button other than the right
        ' one (2) still runs all of the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every flag is cleared before the scans, so a 1 left over from an earlier release cannot
        ' pick a branch or fill a row of the calculseul form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own values for its g, d and b sides. chiffre1g is paired with the
        ' d value of a neighbour 30 px to the left, chiffre1d with the g value of a neighbour 30
        ' px to the right, and chiffre1b with the h value of a neighbour 53 px below.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 5
        ' First placement attempt. It builds each name from triangle1_2, triangle1_4 and
        ' triangle1_6 up to triangle61_6 and compares it with every control in Panel1, so a name
        ' with no matching control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is a tile that has already been placed, because a
                        ' snap below sets Enabled to False. Only tiles whose Top is more than one
                        ' tile height above socle1.Top can serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d". The anchor sits to the
                            ' left, so its d side is the one that touches this tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 px of the spot 30 px right of the
                            ' anchor. For example, with the anchor at Left 100, Top 200, a drop at
                            ' Left 137, Top 205 gives 137-130 = 7 and 205-200 = 5, so it snaps to
                            ' Left 130, Top 200.
                            If triangle1_5.Top - ctrl.Top <= 10 And triangle1_5.Top - ctrl.Top >= -10 And triangle1_5.Left - (ctrl.Left + 30) <= 10 And triangle1_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted on every side, like the side's own code (2
                                ' for d here). Any other colour rejects the drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same key is used for chiffrage(), and the value it
                                    ' leaves in chiffred becomes this pair's neighbour number.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle1_5.Top = ctrl.Top
                                    triangle1_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. This is why the later
                                    ' overlap scans have to exclude triangle1_5 by name.
                                    triangle1_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected drop goes back to triangle1_2's position. The
                                    ' early exit skips the counter and the calculseul form.
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After the snap the position sits exactly on the anchor's grid, so the neighbour searches
        ' use exact equality instead of the 10 px tolerance. They do not apply the socle1 height
        ' limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This looks for a placed tile exactly 30 px to the right at the
                                ' same Top. Its g side (colour 1 or 4) faces this tile's d side.
                                If triangle1_5.Left + 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' If the right-hand neighbour's colour does not match, the
                                        ' placement made above is undone. The tile is re-enabled
                                        ' so it no longer counts as placed for other scans.
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        triangle1_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for a placed tile exactly 53 px below at the same Left, whose h side (colour
        ' 3 or 4) is checked against this tile's b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle1_5.Top + 53 = ctrl3.Top And triangle1_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        triangle1_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' This overlap check scans tiles with suffix 1, 3 or 5. A placed one with exactly the same
        ' Top and Left means the snapped spot is already taken, so the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle1_5 has the suffix 5 and is disabled by now, so without this
                            ' name test it would always match its own position.
                            If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                triangle1_5.Enabled = True
                                triangle1_5.Top = triangle1_2.Top
                                triangle1_5.Left = triangle1_2.Left
                                triangle1_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul form is created for each successful placement. Show() is modeless,
            ' so the handler goes on and fills the form's fields after it is on screen.
            Dim calcul As New calculseul
            calcul.Show()
            ' Row one pairs the left neighbour's value with this tile's chiffre1g. An operation
            ' value outside 1 to 4 leaves the row's numbers and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is not negative. For
                ' example, chiffre2d = 4 and chiffre1g = 6 display as 6 - 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer, so the order of the factors changes
                ' from one placement to the next.
                Randomize()
                ' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2. For
                ' example, Rnd() = 0.7 gives Int(2.4) = 2, which puts this tile's number first.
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
                ' Division also puts the larger number first, so the shown quotient is at least 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two is filled only when a neighbour was found 30 px to the right. Its g value is
            ' paired with this tile's chiffre1d.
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
            ' Row three is filled only when a neighbour was found 53 px below. Its h value is
            ' paired with this tile's chiffre1b.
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
            ' A row with no neighbour shows "/" in place of its numbers, and its result box is
            ' disabled so it cannot take an answer.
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
            ' With only row one in use, the total box is disabled as well, since there is nothing
            ' to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row shows the nombrechiffre prefix with " x"
            ' in front of both of its numbers. Rows that were set to "/" keep their m labels
            ' untouched.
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
        ' Second placement attempt, run only if the first found no anchor. Here the tile goes 30
        ' px to the left of a placed tile, so that tile's g side (colour 1 or 4) is the one
        ' checked.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with the anchor at Left 200, Top 100, a drop at
                                ' Left 165, Top 96 gives 165-170 = -5 and 96-100 = -4, so it snaps
                                ' to Left 170, Top 100.
                                If triangle1_5.Top - ctrl.Top <= 10 And triangle1_5.Top - ctrl.Top >= -10 And triangle1_5.Left - (ctrl.Left - 30) <= 10 And triangle1_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_5.Top = ctrl.Top
                                        triangle1_5.Left = ctrl.Left - 30
                                        triangle1_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and nothing in
                                        ' this handler reads it back.
                                        gauche = 1
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once snapped, this looks for a placed tile exactly 30 px to the left, whose d side
            ' (colour 2 or 4) faces this tile's g side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The shown offsets are mirrored from the first branch: the
                                    ' anchor is now 30 px to the right and the extra neighbour 30
                                    ' px to the left.
                                    If triangle1_5.Left - 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check for a neighbour below is the same as in the first branch and writes the
            ' same chiffre4h. Only its flag, trh2, is different.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle1_5.Top + 53 = ctrl3.Top And triangle1_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as in the first branch. It must run before the form
            ' is shown, so that a taken spot opens no calculseul form.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                    triangle1_5.Enabled = True
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left
                                    triangle1_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one now pairs the right neighbour's g value chiffre2g with this tile's
            ' chiffre1d, and row two pairs the left neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' The same ordering rules apply: larger first for - and :, and a random order for
                ' x.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row three pairs chiffre4h with chiffre1b, exactly as in the first branch.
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
                ' Rows without a neighbour are filled with "/" and their result boxes are
                ' disabled, as above.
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
                ' The m label prefixes follow the same rule as in the first branch, using this
                ' branch's flags.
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
        ' Third placement attempt, run only when neither side placement matched. The tile is
        ' placed 53 px above a placed tile whose h side (colour 3 or 4) faces this tile's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is Top - anchor.Top + 53 within ±10. For example, an
                                ' anchor at Top 300 and a drop at Top 250 give 250-300+53 = 3, so
                                ' the tile snaps to Top 247 with the anchor's Left.
                                If triangle1_5.Top - ctrl.Top + 53 <= 10 And triangle1_5.Top - ctrl.Top + 53 >= -10 And triangle1_5.Left - ctrl.Left <= 10 And triangle1_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle1_5.Top = ctrl.Top - 53
                                        triangle1_5.Left = ctrl.Left
                                        triangle1_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap, this looks for a placed tile exactly 30 px to the left, whose d side
            ' (colour 2 or 4) gives chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The exact equality depends on the snap above having set Left
                                    ' to the anchor's own Left.
                                    If triangle1_5.Left - 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This also looks for a placed tile exactly 30 px to the right, whose g side must be
            ' colour 1 or 4. A mismatch here undoes the placement just like the other checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle1_5.Left + 30 = ctrl3.Left And triangle1_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check runs last, so a taken spot undoes the placement even after all
            ' the neighbours were accepted.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                    triangle1_5.Enabled = True
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left
                                    triangle1_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the lower tile's h value chiffre2h with this tile's chiffre1b. Row
            ' two, when trd3 is set, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' The same ordering rules for -, x and : apply to the second row here.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row three is shown only when trh3 is 1. Otherwise the block below fills it with
                ' "/".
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
                ' Rows without a matched neighbour show "/" and have their result boxes disabled,
                ' as in the other branches.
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
                ' The m label prefixes are applied the same way, guided by trd3 and trh3.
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
        ' If no branch found an anchor, the tile returns to triangle1_2's position. Unlike the
        ' rejection paths, this does not need an early exit.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_5.Top = triangle1_2.Top
            triangle1_5.Left = triangle1_2.Left
        End If
        ' The counter goes up only when a placement got through every check without an early exit.
        ' compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
