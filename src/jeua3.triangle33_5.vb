' Handles a mouse release on the draggable triangle33_5 and decides whether the drop is a valid
' placement among the triangles in Panel1. A right release swaps the piece for triangle33_6.
' Otherwise the handler tries three ways of snapping onto a disabled, even-numbered triangle: to
' its right, to its left, or above it. Each way is tried only if the previous one did not snap.
' After a snap it checks the triangles that now touch the piece's other sides, rejects any
' touching side whose colour code does not match, and rejects landing exactly on a disabled
' odd-numbered triangle. A surviving placement opens a calculseul form with one sum per touching
' side, built from the shared operation value and the digits read after chiffrage, and raises the
' placed-piece counter; any rejection sends the piece back to triangle33_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle33_5; e.button is 1 for the left button
    ''' and 2 for the right one, the two codes the handler tests.
    ''' </summary>
    Private Sub triangle33_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_5.MouseUpEvent
        ' A right release swaps this piece for triangle33_6 wherever that control already sits and
        ' skips all placement logic; BringToFront keeps the swapped piece drawn above the other
        ' triangles in the panel.
        If e.button = 2 Then
            triangle33_5.Visible = False
            triangle33_6.Visible = True
            triangle33_6.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; the placement checks below still run for other
        ' buttons.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Resets the per-drop flags. trgN marks that placement N snapped the piece, while trdN and
        ' trhN mark that rows 2 and 3 of that placement's sums form have a touching side. They are
        ' fields, so values from the previous drop must be cleared before any test reads them.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0


        ' The values this piece shows on its left (g), right (d) and bottom (b) sides. Each is
        ' paired with the value of the neighbour side it touches when the sums are built; b faces
        ' the triangle 53 pixels lower.
        chiffre1g = 6 : chiffre1d = 9 : chiffre1b = 9
        ' First placement: look for a disabled triangle with suffix 2, 4 or 6 whose position puts
        ' this piece directly to its right. A name is built for every a and b and matched against
        ' each control, so the panel is scanned 183 times (61 × 3).
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count as placed, and any triangle whose Top is
                        ' within one triangle1_1 height of socle1's Top, or lower, is left out.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter word "triangle", so
                            ' triangle12_4 gives coul12_4d. That name is stored in couleur1 before
                            ' couleur_triangle runs, and couleur is read afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts when this piece is within 10 pixels, on both axes,
                            ' of the spot 30 pixels right of ctrl at the same Top. For example,
                            ' with ctrl at Left 100, Top 200, a drop at Left 137, Top 195 gives
                            ' offsets 7 and -5 and matches, while Left 141 (offset 11) does not.
                            If (triangle33_5.Top - ctrl.Top <= 10 And triangle33_5.Top - ctrl.Top >= -10) And (triangle33_5.Left - (ctrl.Left + 30) <= 10 And triangle33_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour 4 is accepted on every side checked in this handler; on a
                                ' right (d) side the only other accepted colour is 3. Any other
                                ' colour ends the handler at once, even if a later triangle would
                                ' have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre passes the same coul…d name to chiffrage, and its
                                    ' result is then read from chiffred into chiffre2d for row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping exactly to ctrl.Left + 30 makes the exact-equality
                                    ' neighbour checks below line up. Disabling the piece gives it
                                    ' the same state the searches test for on placed triangles.
                                    triangle33_5.Top = ctrl.Top : triangle33_5.Left = ctrl.Left + 30
                                    triangle33_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the piece back where triangle33_2
                                    ' sits and ends the handler with no sums form and no count.
                                    triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '' par compte partie 2 triangle a droite
        If trg1 = 1 Then
            ' Right neighbour of the snapped piece: a disabled triangle exactly 30 pixels further
            ' right at the same Top. Unlike the ±10 window used to find the first triangle,
            ' neighbours must line up to the pixel. The neighbour's left (g) side faces this piece
            ' and must be colour 2 or 4.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle33_5.Left + 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g fills row 2 of the sums form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clashing neighbour undoes the snap: the piece returns
                                        ' to triangle33_2's position and is re-enabled, since it
                                        ' was disabled when it snapped.
                                        triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                        triangle33_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' compte partie 3 triangle vers le haut
        If trg1 = 1 Then
            ' Lower neighbour: a disabled triangle exactly 53 pixels lower at the same Left has
            ' its top (h) side against this piece's bottom and must be colour 1 or 4.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle33_5.Top + 53 = ctrl3.Top And triangle33_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h fills row 3, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                        triangle33_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ''fin de la partie 3

        For h = 1 To 61
            ' Overlap check: a disabled triangle with suffix 1, 3 or 5 at exactly this piece's
            ' position makes the drop invalid. triangle33_5 is itself in that name set and is
            ' disabled after a snap, so its own name is excluded or it would match itself.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                ' Re-enables the piece so it can be dragged again and returns it
                                ' to triangle33_2's position. This exit comes before the sums form
                                ' and the counter, and it also skips the other two placements.
                                triangle33_5.Enabled = True
                                triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                triangle33_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The first placement snapped: fill row 1 (chiffre1, signe1, chiffre2) from the left
        ' triangle's right value and this piece's left value; rows 2 and 3 are filled only for
        ' accepted neighbours.
        If trg1 = 1 Then
            ' A new calculseul is created for each successful drop and shown before its fields are
            ' filled; the local calcul1 is the only reference held here.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation sets the sign used in every row. 1 adds in fixed order, and 2 puts the
            ' larger of the two values, as compared by >, first: chiffre2d 3 and chiffre1g 6 give
            ' 6 - 3.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer and Rnd lies in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2. A 1 keeps the neighbour's value first; a 2 swaps the order.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so 2 and 8 are shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d under the
            ' same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower triangle's chiffre4h with this piece's chiffre1b under the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If

            End If
            '' on change les champs pas utilisé
            If trd1 = 0 Then
                ' A row with no touching neighbour shows "/" in both operands and the answer box,
                ' and that answer box is disabled so it cannot be filled in.
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total box is likewise set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a filled row gets a label of
            ' nombrechiffre followed by " x"; nombrechiffre 3 gives "3 x". Labels of unfilled rows
            ' keep their values from the form.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '' partie2 triangle de gauche
        If trg1 = 0 Then
            ' Second placement, tried only when the first did not snap. The piece goes 30 pixels
            ' to the left of a disabled even-numbered triangle, so that triangle's left (g) side
            ' faces this piece and must be colour 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 pixel window as the first placement, centred on
                                ' ctrl.Left - 30. With ctrl at Left 100, any drop Left from 60 to
                                ' 80 is accepted.
                                If (triangle33_5.Top - ctrl.Top <= 10 And triangle33_5.Top - ctrl.Top >= -10) And (triangle33_5.Left - (ctrl.Left - 30) <= 10 And triangle33_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_5.Top = ctrl.Top : triangle33_5.Left = ctrl.Left - 30
                                        triangle33_5.Enabled = False
                                        ' This handler sets gauche only here, when the piece snaps
                                        ' to the left of a triangle.
                                        trg2 = 1 : gauche = 1
                                    Else
                                        triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' compte partie 2 droite triangle
            If trg2 = 1 Then
                ' Left-hand neighbour: a disabled triangle exactly 30 pixels further left faces
                ' this piece with its right (d) side, which must be colour 3 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_5.Left - 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d fills row 2 of this form, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' compte partie 3 triangle vers le haut

            If trg2 = 1 Then
                ' Lower neighbour, checked as in the first placement: exactly 53 pixels lower at
                ' the same Left, with colour 1 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle33_5.Top + 53 = ctrl3.Top And triangle33_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as after the first placement, with the same early exit before
            ' any form or count.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                    triangle33_5.Enabled = True
                                    triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                    triangle33_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 of this form pairs the right-hand triangle's left value chiffre2g with this
            ' piece's right value chiffre1d.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                ' Each placement builds its own calculseul; calcul2 is a local, like calcul1.
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g; the ordering per
                ' operation follows the first form.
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
                ' Row 3 reuses chiffre4h and chiffre1b as in the first form.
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

                ' Unfilled rows and the total are set to "/" exactly as for the first form.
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
                ' The " x" labels are applied as in the first form, only to rows 2 and 3 when they
                ' were filled.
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
        ''troisieme partie du triangle allant vers le haut
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement snapped. The piece sits 53
            ' pixels above a disabled even-numbered triangle, whose top (h) side then faces this
            ' piece's bottom and must be colour 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is ±10 pixels around Top = ctrl.Top - 53 and Left =
                                ' ctrl.Left. With ctrl at Top 200, a drop at Top 150 gives 150 -
                                ' 200 + 53 = 3, so the piece snaps to Top 147.
                                If (triangle33_5.Top - ctrl.Top + 53 <= 10 And triangle33_5.Top - ctrl.Top + 53 >= -10) And (triangle33_5.Left - ctrl.Left <= 10 And triangle33_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping to exact coordinates makes the Left ± 30
                                        ' equality tests that follow line up.
                                        triangle33_5.Top = ctrl.Top - 53 : triangle33_5.Left = ctrl.Left
                                        triangle33_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' compte partie 2 droite triangle
            If trg3 = 1 Then
                ' Left-hand neighbour at Left - 30 whose right (d) side must be colour 3 or 4, as
                ' in the second placement.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_5.Left - 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' compte partie 2 gauche triangle
            If trg3 = 1 Then
                ' Right-hand neighbour at Left + 30 whose left (g) side must be colour 2 or 4; a
                ' mismatch undoes the snap like the other neighbour checks.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle33_5.Left + 30 = ctrl3.Left And triangle33_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as in the other placements.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                    triangle33_5.Enabled = True
                                    triangle33_5.Top = triangle33_2.Top : triangle33_5.Left = triangle33_2.Left
                                    triangle33_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the lower triangle's top value chiffre2h with this piece's bottom value
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' Row 2 is filled from chiffre3d and chiffre1g when trd3 is set, using the same
                ' ordering rules.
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

                ' Row 3 follows the same pattern from chiffre4h and chiffre1b when trh3 is set.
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

                ' Unfilled rows and the total are set to "/" and disabled as for the other forms.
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
                ' The " x" labels are added as in the other forms, to rows 2 and 3 only when they
                ' were filled.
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

        ' A successful drop adds exactly one to compteurtriangle, because a placement is tried
        ' only when the earlier ones did not snap, so at most one trg flag is 1. The label
        ' compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ''dans le cas ou on clique dans le vide

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' A drop that matched no triangle returns the piece to triangle33_2's position and
            ' leaves its Enabled state unchanged.
            triangle33_5.Top = triangle33_2.Top
            triangle33_5.Left = triangle33_2.Left
        End If


    End Sub


End Class
