' Handles the mouse-up of the draggable tile triangle42_3 inside Panel1: a right click swaps it
' for triangle42_4, and any other button tests the drop against already placed, disabled tiles
' with even suffixes, snapping the tile to one of them. Three placement paths are tried in order:
' to the right of an anchor (trg1), to its left (trg2), then 53 pixels above it (trg3), each later
' path only when the earlier ones found nothing. Once snapped and disabled, the tile's other sides
' are compared with exact neighbours, and any colour mismatch or overlap with a placed
' odd-suffixed tile sends it back to triangle42_2's position and ends the handler. On success a
' new calculseul form is filled with one to three number pairs joined by the sign chosen by
' operation, and compteurtriangle grows by one. couleur_triangle and chiffrage are driven only
' through fields: couleur1 or chiffre is set before each call, and couleur or chiffred, chiffreg
' or chiffreh is read after it.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle42_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_3.MouseUpEvent
        ' Button 2 (right) swaps this tile for triangle42_4; the placement checks below do not run
        ' for triangle42_3.
        If e.button = 2 Then
            ' Hiding this tile and raising its twin keeps only one of the pair visible and on top,
            ' so later clicks land on triangle42_4.
            triangle42_3.Visible = False
            triangle42_4.Visible = True
            triangle42_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a middle-button release (button 4) leaves the
        ' flag as it was but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine tr flags are shared fields, so they are zeroed on every drop; otherwise matches
        ' from a previous drop would select a path and fill rows of the calculation form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers, one per side: chiffre1g is paired with a neighbour's
        ' d value, chiffre1d with a neighbour's g value, and chiffre1b with a neighbour's h value
        ' when the calculation form is filled.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1b = 7

        ' The candidate names are triangle1_2 to triangle61_6 with even suffixes 2, 4 and 6 only,
        ' and each name is compared with every control in Panel1; when several anchors qualify,
        ' the last in this order decides the final position.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) tiles count as anchors, and only if their Top is
                        ' above socle1.Top minus one tile height, so tiles sitting on the bottom
                        ' row never attract this one sideways.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' "triangle15_4" couleur1 becomes "coul15_4d", naming the anchor's d
                            ' side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must already hold
                            ' the side name when it runs.
                            couleur_triangle()
                            ' The drop counts as touching the anchor's right when both offsets are
                            ' within 10 pixels of the slot at (ctrl.Top, ctrl.Left + 30); for an
                            ' anchor at Top 100, Left 200 a drop at Top 106, Left 224 gives
                            ' differences 6 and -6 and snaps to Top 100, Left 230.
                            If (triangle42_3.Top - ctrl.Top <= 10 And triangle42_3.Top - ctrl.Top >= -10) And (triangle42_3.Left - (ctrl.Left + 30) <= 10 And triangle42_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this side only couleur values 1 and 4 are accepted; any other
                                ' value rejects the drop before any flag or number is recorded.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage runs on the name held in chiffre, and its result
                                    ' is taken from chiffred, so the anchor's number ends up in
                                    ' chiffre2d for the first row of the form.
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is what lets the neighbour checks
                                    ' below use strict equality instead of a tolerance.
                                    triangle42_3.Top = ctrl.Top
                                    triangle42_3.Left = ctrl.Left + 30
                                    triangle42_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected drop returns the tile to triangle42_2's position
                                    ' and exits, so no counter change and no calculation form
                                    ' happen.
                                    triangle42_3.Top = triangle42_2.Top
                                    triangle42_3.Left = triangle42_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile snapped, a placed tile starting exactly 30 pixels to its right must show a
        ' g side whose colour fits; any colour from 1 to 4 is accepted here.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is named the same way as the anchor side,
                                ' for example "coul15_4g" for triangle15_4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is required here, so only a neighbour at
                                ' precisely Left + 30 and the same Top is considered.
                                If (triangle42_3.Left + 30) = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so a rejection
                                        ' here must enable it again besides moving it back, or it
                                        ' could no longer be dragged.
                                        triangle42_3.Top = triangle42_2.Top
                                        triangle42_3.Left = triangle42_2.Left
                                        triangle42_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The tile below must start exactly 53 pixels lower at the same Left, and its h side must
        ' have couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle42_3.Top + 53) = ctrl3.Top And triangle42_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row of the form, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle42_3.Top = triangle42_2.Top
                                        triangle42_3.Left = triangle42_2.Left
                                        triangle42_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This pass walks the odd-suffixed names 1, 3 and 5; a disabled one sitting at exactly the
        ' tile's new position means the slot is already taken.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Because the tile is itself disabled after snapping and its own name
                            ' has an odd suffix, the name test keeps it from matching itself.
                            If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then
                                ' Setting Enabled before and after the move makes sure the
                                ' returned tile can be picked up again.
                                triangle42_3.Enabled = True
                                triangle42_3.Top = triangle42_2.Top
                                triangle42_3.Left = triangle42_2.Left
                                triangle42_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A calculation form appears only when this path snapped the tile; the side rows are
        ' filled only for the neighbours that matched.
        If trg1 = 1 Then
            ' A fresh calculseul instance is shown modelessly for each successful drop, so the
            ' handler carries on filling its fields after Show.
            Dim calculsuivant As New calculseul
            calculsuivant.Show()
            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":"; any
            ' other value leaves the first row's numbers and sign untouched.
            If operation = 1 Then
                calculsuivant.chiffre1.Text = chiffre2d
                calculsuivant.chiffre2.Text = chiffre1g
                calculsuivant.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so with chiffre2d at 4 and
                ' chiffre1g at 7 the row reads 7 - 4 and never goes negative.
                If chiffre2d > chiffre1g Then
                    calculsuivant.chiffre1.Text = chiffre2d
                    calculsuivant.chiffre2.Text = chiffre1g
                Else
                    calculsuivant.chiffre1.Text = chiffre1g
                    calculsuivant.chiffre2.Text = chiffre2d
                End If
                calculsuivant.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer before each draw, and Int(2 * Rnd() + 1) is 1
                ' or 2 because Rnd is at least 0 and below 1.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                ' For multiplication the operand order is left to chance, since either order gives
                ' the same product.
                If mul = 1 Then
                    calculsuivant.chiffre1.Text = chiffre2d
                    calculsuivant.chiffre2.Text = chiffre1g
                Else
                    calculsuivant.chiffre1.Text = chiffre1g
                    calculsuivant.chiffre2.Text = chiffre2d
                End If
                calculsuivant.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, as with subtraction.
                If chiffre2d > chiffre1g Then
                    calculsuivant.chiffre1.Text = chiffre2d
                    calculsuivant.chiffre2.Text = chiffre1g
                Else
                    calculsuivant.chiffre1.Text = chiffre1g
                    calculsuivant.chiffre2.Text = chiffre2d
                End If
                calculsuivant.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched, using its g
            ' value against this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculsuivant.chiffre3.Text = chiffre3g
                    calculsuivant.chiffre4.Text = chiffre1d
                    calculsuivant.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculsuivant.chiffre3.Text = chiffre3g
                        calculsuivant.chiffre4.Text = chiffre1d
                    Else
                        calculsuivant.chiffre3.Text = chiffre1d
                        calculsuivant.chiffre4.Text = chiffre3g
                    End If
                    calculsuivant.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsuivant.chiffre3.Text = chiffre3g
                        calculsuivant.chiffre4.Text = chiffre1d
                    Else
                        calculsuivant.chiffre3.Text = chiffre1d
                        calculsuivant.chiffre4.Text = chiffre3g
                    End If
                    calculsuivant.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculsuivant.chiffre3.Text = chiffre3g
                        calculsuivant.chiffre4.Text = chiffre1d
                    Else
                        calculsuivant.chiffre3.Text = chiffre1d
                        calculsuivant.chiffre4.Text = chiffre3g
                    End If
                    calculsuivant.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the tile below matched, pairing its h value with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculsuivant.chiffre5.Text = chiffre4h
                    calculsuivant.chiffre6.Text = chiffre1b
                    calculsuivant.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculsuivant.chiffre5.Text = chiffre4h
                        calculsuivant.chiffre6.Text = chiffre1b
                    Else
                        calculsuivant.chiffre5.Text = chiffre1b
                        calculsuivant.chiffre6.Text = chiffre4h
                    End If
                    calculsuivant.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsuivant.chiffre5.Text = chiffre4h
                        calculsuivant.chiffre6.Text = chiffre1b
                    Else
                        calculsuivant.chiffre5.Text = chiffre1b
                        calculsuivant.chiffre6.Text = chiffre4h
                    End If
                    calculsuivant.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculsuivant.chiffre5.Text = chiffre4h
                        calculsuivant.chiffre6.Text = chiffre1b
                    Else
                        calculsuivant.chiffre5.Text = chiffre1b
                        calculsuivant.chiffre6.Text = chiffre4h
                    End If
                    calculsuivant.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour shows "/" in both operand boxes and its result box, which is
            ' also disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculsuivant.chiffre3.Text = "/"
                calculsuivant.chiffre4.Text = "/"
                calculsuivant.resultat2.Text = "/"
                calculsuivant.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculsuivant.chiffre5.Text = "/"
                calculsuivant.chiffre6.Text = "/"
                calculsuivant.resultat3.Text = "/"
                calculsuivant.resultat3.Enabled = False
            End If
            ' total is blanked and disabled only when neither side row exists, so a single-row sum
            ' has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculsuivant.total.Text = "/"
                calculsuivant.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled row gets nombrechiffre followed by " x" in
            ' its m labels; rows shown as "/" keep their m labels as they were.
            If chiffremultiple = 1 Then
                calculsuivant.m1.Text = nombrechiffre & " x"
                calculsuivant.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculsuivant.m3.Text = nombrechiffre & " x"
                    calculsuivant.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculsuivant.m5.Text = nombrechiffre & " x"
                    calculsuivant.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The left-side path runs only when no anchor accepted the tile on its right; it mirrors
        ' the first path with the slot 30 pixels to the anchor's left and reads the anchor's g
        ' side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the target slot is (ctrl.Top, ctrl.Left - 30); an anchor at
                                ' Left 200 takes drops whose Left lies between 160 and 180 and
                                ' snaps them to 170.
                                If (triangle42_3.Top - ctrl.Top <= 10 And triangle42_3.Top - ctrl.Top >= -10) And (triangle42_3.Left - (ctrl.Left - 30) <= 10 And triangle42_3.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's g side accepts any couleur from 1 to 4, unlike
                                    ' the d side, which accepts only 1 and 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle42_3.Top = ctrl.Top
                                        triangle42_3.Left = ctrl.Left - 30
                                        triangle42_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle42_3.Top = triangle42_2.Top
                                        triangle42_3.Left = triangle42_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile on the anchor's left, its own left neighbour starts exactly 30 pixels
            ' further left and is checked on its d side with couleur 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle42_3.Left - 30) = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds the second row, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_3.Top = triangle42_2.Top
                                            triangle42_3.Left = triangle42_2.Left
                                            triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The tile below is checked exactly as in the first path: 53 pixels lower, same Left,
            ' h side with couleur 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle42_3.Top + 53) = ctrl3.Top And triangle42_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle42_3.Top = triangle42_2.Top
                                            triangle42_3.Left = triangle42_2.Left
                                            triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for this path, since the tile may now sit on a new
            ' slot.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then
                                    triangle42_3.Enabled = True
                                    triangle42_3.Top = triangle42_2.Top
                                    triangle42_3.Left = triangle42_2.Left
                                    triangle42_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is built as in the first path, but the first row pairs the anchor's g value
            ' chiffre2g with chiffre1d.
            If trg2 = 1 Then
                Dim calculsuivant As New calculseul
                calculsuivant.Show()
                If operation = 1 Then
                    calculsuivant.chiffre1.Text = chiffre2g
                    calculsuivant.chiffre2.Text = chiffre1d
                    calculsuivant.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g at 2 and chiffre1d at 3 the subtraction row shows 3 - 2.
                    If chiffre2g > chiffre1d Then
                        calculsuivant.chiffre1.Text = chiffre2g
                        calculsuivant.chiffre2.Text = chiffre1d
                    Else
                        calculsuivant.chiffre1.Text = chiffre1d
                        calculsuivant.chiffre2.Text = chiffre2g
                    End If
                    calculsuivant.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsuivant.chiffre1.Text = chiffre2g
                        calculsuivant.chiffre2.Text = chiffre1d
                    Else
                        calculsuivant.chiffre1.Text = chiffre1d
                        calculsuivant.chiffre2.Text = chiffre2g
                    End If
                    calculsuivant.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculsuivant.chiffre1.Text = chiffre2g
                        calculsuivant.chiffre2.Text = chiffre1d
                    Else
                        calculsuivant.chiffre1.Text = chiffre1d
                        calculsuivant.chiffre2.Text = chiffre2g
                    End If
                    calculsuivant.signe1.Text = ":"
                End If
                ' The second row pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculsuivant.chiffre3.Text = chiffre3d
                        calculsuivant.chiffre4.Text = chiffre1g
                        calculsuivant.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsuivant.chiffre3.Text = chiffre3d
                            calculsuivant.chiffre4.Text = chiffre1g
                        Else
                            calculsuivant.chiffre3.Text = chiffre1g
                            calculsuivant.chiffre4.Text = chiffre3d
                        End If
                        calculsuivant.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsuivant.chiffre3.Text = chiffre3d
                            calculsuivant.chiffre4.Text = chiffre1g
                        Else
                            calculsuivant.chiffre3.Text = chiffre1g
                            calculsuivant.chiffre4.Text = chiffre3d
                        End If
                        calculsuivant.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsuivant.chiffre3.Text = chiffre3d
                            calculsuivant.chiffre4.Text = chiffre1g
                        Else
                            calculsuivant.chiffre3.Text = chiffre1g
                            calculsuivant.chiffre4.Text = chiffre3d
                        End If
                        calculsuivant.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculsuivant.chiffre5.Text = chiffre4h
                        calculsuivant.chiffre6.Text = chiffre1b
                        calculsuivant.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculsuivant.chiffre5.Text = chiffre4h
                            calculsuivant.chiffre6.Text = chiffre1b
                        Else
                            calculsuivant.chiffre5.Text = chiffre1b
                            calculsuivant.chiffre6.Text = chiffre4h
                        End If
                        calculsuivant.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsuivant.chiffre5.Text = chiffre4h
                            calculsuivant.chiffre6.Text = chiffre1b
                        Else
                            calculsuivant.chiffre5.Text = chiffre1b
                            calculsuivant.chiffre6.Text = chiffre4h
                        End If
                        calculsuivant.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculsuivant.chiffre5.Text = chiffre4h
                            calculsuivant.chiffre6.Text = chiffre1b
                        Else
                            calculsuivant.chiffre5.Text = chiffre1b
                            calculsuivant.chiffre6.Text = chiffre4h
                        End If
                        calculsuivant.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matching neighbour are blanked and disabled exactly as in the
                ' first path.
                If trd2 = 0 Then
                    calculsuivant.chiffre3.Text = "/"
                    calculsuivant.chiffre4.Text = "/"
                    calculsuivant.resultat2.Text = "/"
                    calculsuivant.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculsuivant.chiffre5.Text = "/"
                    calculsuivant.chiffre6.Text = "/"
                    calculsuivant.resultat3.Text = "/"
                    calculsuivant.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculsuivant.total.Text = "/"
                    calculsuivant.total.Enabled = False
                End If
                ' The m labels follow the same rule as in the first path, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculsuivant.m1.Text = nombrechiffre & " x"
                    calculsuivant.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculsuivant.m3.Text = nombrechiffre & " x"
                        calculsuivant.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculsuivant.m5.Text = nombrechiffre & " x"
                        calculsuivant.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The vertical path runs only when both horizontal paths failed; it places the tile 53
        ' pixels above an anchor and reads the anchor's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test asks whether Top is within 10 pixels of ctrl.Top - 53:
                                ' for an anchor at Top 300, a drop at Top 250 gives 250 - 300 + 53
                                ' = 3 and snaps to Top 247 at the anchor's Left.
                                If (triangle42_3.Top - ctrl.Top + 53 <= 10 And triangle42_3.Top - ctrl.Top + 53 >= -10) And (triangle42_3.Left - ctrl.Left <= 10 And triangle42_3.Left - ctrl.Left >= -10) Then
                                    ' As for every h side, only couleur 2 or 4 is accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle42_3.Top = ctrl.Top - 53
                                        triangle42_3.Left = ctrl.Left
                                        triangle42_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_3.Top = triangle42_2.Top
                                        triangle42_3.Left = triangle42_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From the raised position the tile's left neighbour must start exactly 30 pixels to
            ' its left and show a d side with couleur 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle42_3.Left - 30) = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_3.Top = triangle42_2.Top
                                            triangle42_3.Left = triangle42_2.Left
                                            triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour must start exactly 30 pixels to the right at the same Top, and
            ' its g side may have any couleur from 1 to 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle42_3.Left + 30) = ctrl3.Left And triangle42_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle42_3.Top = triangle42_2.Top
                                            triangle42_3.Left = triangle42_2.Left
                                            triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap test as the other paths, run against the tile's position after the
            ' vertical snap.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then
                                    triangle42_3.Enabled = True
                                    triangle42_3.Top = triangle42_2.Top
                                    triangle42_3.Left = triangle42_2.Left
                                    triangle42_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's h value chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim calculsuivant As New calculseul
                calculsuivant.Show()
                If operation = 1 Then
                    calculsuivant.chiffre1.Text = chiffre2h
                    calculsuivant.chiffre2.Text = chiffre1b
                    calculsuivant.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculsuivant.chiffre1.Text = chiffre2h
                        calculsuivant.chiffre2.Text = chiffre1b
                    Else
                        calculsuivant.chiffre1.Text = chiffre1b
                        calculsuivant.chiffre2.Text = chiffre2h
                    End If
                    calculsuivant.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsuivant.chiffre1.Text = chiffre2h
                        calculsuivant.chiffre2.Text = chiffre1b
                    Else
                        calculsuivant.chiffre1.Text = chiffre1b
                        calculsuivant.chiffre2.Text = chiffre2h
                    End If
                    calculsuivant.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculsuivant.chiffre1.Text = chiffre2h
                        calculsuivant.chiffre2.Text = chiffre1b
                    Else
                        calculsuivant.chiffre1.Text = chiffre1b
                        calculsuivant.chiffre2.Text = chiffre2h
                    End If
                    calculsuivant.signe1.Text = ":"
                End If
                ' The second row pairs chiffre3d with chiffre1g when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculsuivant.chiffre3.Text = chiffre3d
                        calculsuivant.chiffre4.Text = chiffre1g
                        calculsuivant.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsuivant.chiffre3.Text = chiffre3d
                            calculsuivant.chiffre4.Text = chiffre1g
                        Else
                            calculsuivant.chiffre3.Text = chiffre1g
                            calculsuivant.chiffre4.Text = chiffre3d
                        End If
                        calculsuivant.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsuivant.chiffre3.Text = chiffre3d
                            calculsuivant.chiffre4.Text = chiffre1g
                        Else
                            calculsuivant.chiffre3.Text = chiffre1g
                            calculsuivant.chiffre4.Text = chiffre3d
                        End If
                        calculsuivant.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsuivant.chiffre3.Text = chiffre3d
                            calculsuivant.chiffre4.Text = chiffre1g
                        Else
                            calculsuivant.chiffre3.Text = chiffre1g
                            calculsuivant.chiffre4.Text = chiffre3d
                        End If
                        calculsuivant.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculsuivant.chiffre5.Text = chiffre4h
                        calculsuivant.chiffre6.Text = chiffre1b
                        calculsuivant.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculsuivant.chiffre5.Text = chiffre4h
                            calculsuivant.chiffre6.Text = chiffre1b
                        Else
                            calculsuivant.chiffre5.Text = chiffre1b
                            calculsuivant.chiffre6.Text = chiffre4h
                        End If
                        calculsuivant.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsuivant.chiffre5.Text = chiffre4h
                            calculsuivant.chiffre6.Text = chiffre1b
                        Else
                            calculsuivant.chiffre5.Text = chiffre1b
                            calculsuivant.chiffre6.Text = chiffre4h
                        End If
                        calculsuivant.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculsuivant.chiffre5.Text = chiffre4h
                            calculsuivant.chiffre6.Text = chiffre1b
                        Else
                            calculsuivant.chiffre5.Text = chiffre1b
                            calculsuivant.chiffre6.Text = chiffre4h
                        End If
                        calculsuivant.signe3.Text = ":"
                    End If
                End If
                ' Absent rows get "/" and disabled result boxes, as in the other two paths.
                If trd3 = 0 Then
                    calculsuivant.chiffre3.Text = "/"
                    calculsuivant.chiffre4.Text = "/"
                    calculsuivant.resultat2.Text = "/"
                    calculsuivant.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculsuivant.chiffre5.Text = "/"
                    calculsuivant.chiffre6.Text = "/"
                    calculsuivant.resultat3.Text = "/"
                    calculsuivant.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculsuivant.total.Text = "/"
                    calculsuivant.total.Enabled = False
                End If
                ' m labels are set only for rows whose flag is 1.
                If chiffremultiple = 1 Then
                    calculsuivant.m1.Text = nombrechiffre & " x"
                    calculsuivant.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculsuivant.m3.Text = nombrechiffre & " x"
                        calculsuivant.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculsuivant.m5.Text = nombrechiffre & " x"
                        calculsuivant.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Exactly one of the three paths can succeed per drop, so the counter grows by one and its
        ' text box shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was within reach, the tile goes back to triangle42_2's position; it was
        ' never disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_3.Top = triangle42_2.Top
            triangle42_3.Left = triangle42_2.Left
        End If
    End Sub
End Class
