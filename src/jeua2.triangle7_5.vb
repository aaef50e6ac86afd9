' Handles the release of the mouse over the tile triangle7_5. It tries to snap the tile into a
' slot next to, or above, a tile that is already placed. It checks that the touching edges carry
' compatible colour codes, and on success it opens a calculseul form with one arithmetic exercise
' for each touching edge. Three placement attempts run in a fixed order: to the right of a placed
' tile, to its left, then above it, and each attempt runs only if the earlier ones found no
' anchor. All attempts share form-level fields: couleur1 and chiffre are set before calls to
' couleur_triangle and chiffrage, and couleur, chiffred, chiffreg and chiffreh are read after
' them. A tile counts as placed when Enabled is False, and triangle7_2's position is where a
' rejected tile goes back to.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle7_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_5.MouseUpEvent
        ' Button 2 is the right button. It hides this tile and shows triangle7_6 in the same
        ' place. The placement code below does not run for triangle7_5.
        If e.button = 2 Then
            triangle7_5.Visible = False
            triangle7_6.Visible = True
            triangle7_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than 2 still runs all of the
        ' placement logic below, not just button 1.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are reset to 0 on every release, and the later If blocks depend on that.
        ' trg1, trg2 and trg3 record which of the three attempts anchored the tile. The trd and
        ' trh flags record whether that attempt also found a matching second or third neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge values. chiffre1g is paired with the value of a neighbour
        ' on its left side, chiffre1d with a neighbour on its right side, and chiffre1b with the
        ' "h" value of the tile directly below or directly above it.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 3
        ' First attempt: look for a disabled tile whose slot lies just to the left of where
        ' triangle7_5 was dropped. Only the even suffixes 2, 4 and 6 are scanned here. Each
        ' candidate name is built as "triangle" + a + "_" + b and compared with every control in
        ' Panel1, so each name costs a full pass over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. For this anchor step they must also
                        ' have a Top smaller than socle1.Top minus one triangle1_1 height. The
                        ' neighbour scans further down do not apply that height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 removes the eight-letter "triangle" prefix, so
                            ' "triangle7_2" gives "coul7_2d". The length of 12 is only there to
                            ' cover any suffix. couleur is read right after couleur_triangle
                            ' returns.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is the snap window: the drop point must be within 10 pixels, in
                            ' both directions, of the slot 30 pixels right of ctrl. Example: with
                            ' ctrl at Left 100, Top 200 and the tile released at Left 137, Top
                            ' 195, the differences are 137 - 130 = 7 and 195 - 200 = -5. Both are
                            ' inside the window, so the tile snaps to Left 130, Top 200.
                            If triangle7_5.Top - ctrl.Top <= 10 And triangle7_5.Top - ctrl.Top >= -10 And triangle7_5.Left - (ctrl.Left + 30) <= 10 And triangle7_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A colour code of 3 or 4 on the anchor's right edge accepts the
                                ' join. Any other code sends the tile back to triangle7_2's
                                ' position and ends the handler, so the form does not open and the
                                ' counter does not change.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffred is read right after chiffrage returns. Its value,
                                    ' stored in chiffre2d, is one of the two operands of row 1 of
                                    ' the exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle7_5.Top = ctrl.Top
                                    triangle7_5.Left = ctrl.Left + 30
                                    ' Enabled = False is the same mark this handler uses to
                                    ' recognise placed tiles in Panel1. The scan does not stop at
                                    ' a match, so a later tile that also fits the window would
                                    ' move the tile again and overwrite chiffre2d.
                                    triangle7_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle7_5.Top = triangle7_2.Top
                                    triangle7_5.Left = triangle7_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile now at exact coordinates, look for a disabled tile exactly 30 pixels to
        ' its right at the same Top. Equality is used rather than a window, so a neighbour that is
        ' off by even one pixel is ignored.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle7_5.Left + 30 = ctrl2.Left And triangle7_5.Top = ctrl2.Top Then
                                    ' The right-hand neighbour's "g" colour must be 1 or 4. On a
                                    ' mismatch the tile is re-enabled and returned to
                                    ' triangle7_2's position, which undoes the snap. trg1 stays 1,
                                    ' but Exit Sub means neither the form nor the counter is
                                    ' reached.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle7_5.Top = triangle7_2.Top
                                        triangle7_5.Left = triangle7_2.Left
                                        triangle7_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The same pattern applies to the tile directly below: it must be 53 pixels lower at the
        ' same Left, and its "h" colour must be 2 or 4. A mismatch undoes the placement; a match
        ' stores chiffreh in chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle7_5.Top + 53 = ctrl3.Top And triangle7_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle7_5.Top = triangle7_2.Top
                                        triangle7_5.Left = triangle7_2.Left
                                        triangle7_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: scan the odd suffixes 1, 3 and 5 for a disabled tile at exactly the same
        ' Top and Left as triangle7_5, skipping triangle7_5 itself by name. A clash sends the tile
        ' back to its start re-enabled and exits before any form opens. Example: if triangle7_5
        ' snapped to Left 130, Top 200 and a disabled triangle8_3 already sits there, the
        ' placement is undone. This scan runs even when trg1 is 0.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
                                triangle7_5.Enabled = True
                                triangle7_5.Top = triangle7_2.Top
                                triangle7_5.Left = triangle7_2.Left
                                triangle7_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul form is created and shown before its fields are filled. Row 1 uses
            ' chiffre1, chiffre2 and signe1; row 2 uses chiffre3, chiffre4 and signe2; row 3 uses
            ' chiffre5, chiffre6 and signe3.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the exercise. 1 is addition in fixed order. 2 is subtraction, with
            ' whichever value wins the > test placed first. 3 is multiplication, with the order
            ' chosen at random. 4 is division, ordered like subtraction. Example for 2: chiffre2d
            ' = 3 against chiffre1g = 5 fails the > test, so row 1 reads 5 - 3.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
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
                ' or 2 with equal chance. 1 keeps the neighbour's value first and 2 swaps the
                ' operands. Randomize reseeds from the system timer on each call.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' this tile's chiffre1d and uses the same four operation rules as row 1.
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
            ' Row 3 also depends on its neighbour, here the tile below, and pairs chiffre4h with
            ' chiffre1b under the same rules.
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
            ' A row with no matching neighbour shows "/" in both operands and in its result box.
            ' The result box is also disabled, so it cannot be filled in.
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
            ' When only row 1 is in use there is nothing to add up, so total is also set to "/"
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row in use gets multiplier labels made of
            ' nombrechiffre followed by " x". Row 1 always gets them; rows 2 and 3 get them only
            ' if their neighbour matched.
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
        ' Second attempt, reached only when no right-side anchor was found. The tile is tested
        ' against the slot 30 pixels left of a disabled tile, under the same socle1 height limit
        ' as before.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Here the target slot is at ctrl.Left - 30. Example: with ctrl at
                                ' Left 100, Top 200 and the tile released at Left 65, Top 208, the
                                ' differences are 65 - 70 = -5 and 208 - 200 = 8, so the tile
                                ' snaps to Left 70, Top 200.
                                If triangle7_5.Top - ctrl.Top <= 10 And triangle7_5.Top - ctrl.Top >= -10 And triangle7_5.Left - (ctrl.Left - 30) <= 10 And triangle7_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor now lies to the right, so its "g" colour is
                                    ' checked against 1 or 4 and its value goes into chiffre2g.
                                    ' gauche is set only by this attempt.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_5.Top = ctrl.Top
                                        triangle7_5.Left = ctrl.Left - 30
                                        triangle7_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle7_5.Top = triangle7_2.Top
                                        triangle7_5.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour exactly 30 pixels to the left must show "d" colour 3 or 4. Its value
            ' goes into chiffre3d for row 2, paired with chiffre1g; a mismatch undoes the
            ' placement.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle7_5.Left - 30 = ctrl2.Left And triangle7_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_5.Top = triangle7_2.Top
                                            triangle7_5.Left = triangle7_2.Left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The tile below uses the same rule as in the first attempt: 53 pixels lower at the
            ' same Left, with "h" colour 2 or 4, and its value goes into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle7_5.Top + 53 = ctrl3.Top And triangle7_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle7_5.Top = triangle7_2.Top
                                            triangle7_5.Left = triangle7_2.Left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same odd-suffix overlap guard as in the first attempt, and it runs
            ' whether or not trg2 was set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
                                    triangle7_5.Enabled = True
                                    triangle7_5.Top = triangle7_2.Top
                                    triangle7_5.Left = triangle7_2.Left
                                    triangle7_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Filling the form mirrors the first attempt, with the operands swapped to match the
            ' sides. Row 1 pairs chiffre2g with chiffre1d and row 2 pairs chiffre3d with
            ' chiffre1g; row 3 is unchanged.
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
        ' Third attempt, run only when neither side attempt anchored. Here the tile is placed
        ' directly above a disabled tile instead of beside it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test is the same as requiring triangle7_5.Top to be within
                                ' 10 pixels of ctrl.Top - 53, and Left to be within 10 pixels of
                                ' ctrl.Left. Example: with ctrl at Top 300, Left 130 and the tile
                                ' released at Top 250, Left 126, the differences are 3 and -4, so
                                ' the tile snaps to Top 247, Left 130.
                                If triangle7_5.Top - ctrl.Top + 53 <= 10 And triangle7_5.Top - ctrl.Top + 53 >= -10 And triangle7_5.Left - ctrl.Left <= 10 And triangle7_5.Left - ctrl.Left >= -10 Then
                                    ' The lower tile's "h" colour must be 2 or 4, the same rule
                                    ' used for the tile below in the other attempts. Its value
                                    ' becomes chiffre2h, which row 1 pairs with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle7_5.Top = ctrl.Top - 53
                                        triangle7_5.Left = ctrl.Left
                                        triangle7_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle7_5.Top = triangle7_2.Top
                                        triangle7_5.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The raised tile's left neighbour uses the same exact 30-pixel test as in the second
            ' attempt, with "d" colour 3 or 4. A match fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle7_5.Left - 30 = ctrl2.Left And triangle7_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_5.Top = triangle7_2.Top
                                            triangle7_5.Left = triangle7_2.Left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The raised tile's right neighbour is checked on its "g" colour against codes 1 or 4.
            ' A match stores chiffreg in chiffre3g and sets trd3, and a mismatch undoes the
            ' placement.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle7_5.Left + 30 = ctrl3.Left And triangle7_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle7_5.Top = triangle7_2.Top
                                            triangle7_5.Left = triangle7_2.Left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same odd-suffix overlap guard again. It runs before the form is built,
            ' so a clash is rejected without opening calculseul.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_5.Top = ctrl4.Top And triangle7_5.Left = ctrl4.Left And ctrl4.Name <> "triangle7_5" Then
                                    triangle7_5.Enabled = True
                                    triangle7_5.Top = triangle7_2.Top
                                    triangle7_5.Left = triangle7_2.Left
                                    triangle7_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For this attempt, row 1 pairs chiffre2h with chiffre1b and row 2 pairs chiffre3d
            ' with chiffre1g. Rows 2 and 3 are driven by trd3 and trh3.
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
        ' A successful anchor from any of the three attempts counts as one placed tile.
        ' compteurtriangle is incremented and its new value is written into compteur. Runs that
        ' ended through Exit Sub never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no attempt anchored, the tile returns to triangle7_2's position and its Enabled state
        ' is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_5.Top = triangle7_2.Top
            triangle7_5.Left = triangle7_2.Left
        End If
    End Sub
End Class
