' Handles the drop of the draggable tile triangle39_1 on Panel1. It searches the disabled tiles
' whose names end in _2, _4 or _6 for one to snap against, and accepts the snap only when the
' colour code of the touching side allows it. After that it checks the other neighbours of the new
' spot, and it undoes the move if an odd-numbered tile already sits there. When the drop is
' accepted, it opens a calculseul form with up to three rows built from this tile's fixed values,
' the neighbours' values and the current operation. The helpers pass data through form-level
' fields, so couleur1 must be set before couleur_triangle is called and couleur read after it, and
' chiffre must be set before chiffrage is called and chiffred, chiffreg or chiffreh read after it.
Imports System.Media
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle39_1, whatever the button. After a left release it tries
    ''' three placements in a fixed order: to the right of a fixed tile, then to its left, then
    ''' above it. Each later placement is tried only when no earlier one snapped.
    ''' </summary>
    Private Sub triangle39_1_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_1.MouseUpEvent
        ' The right button hides this tile and shows triangle39_2 in front of it. The placement
        ' search below does not run afterwards.
        If e.button = 2 Then
            triangle39_1.Visible = False
            triangle39_2.Visible = True
            triangle39_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears _mouseDown. Any other button except the right one (code
            ' 2) still falls through and runs the whole placement search below.
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep their values between calls.
        ' Resetting all nine here stops an earlier drop's result from gating the second and third
        ' placements (which need trg1 = 0) or from filling rows in the new calculation form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own values in the calculation rows. chiffre1g is paired with a
        ' left neighbour's d value, chiffre1d with a g value and chiffre1b with an h value. They
        ' are fixed for triangle39_1, while the neighbour values come from chiffrage.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 3
        'rechercher resultat9 case 9
        For a = 1 To 61
            ' Step 2 from 2 gives the suffixes 2, 4 and 6. With a running from 1 to 61 that is 183
            ' candidate names, and each one is compared against every control in Panel1, so the
            ' search scans the whole panel many times over.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables triangle39_1 once it snaps, so disabled tiles are
                        ' treated as ones already fixed in place. The Top test keeps only tiles
                        ' whose top lies more than one tile height above socle1. Tiles still
                        ' resting near socle1 cannot be snapped to.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            'valeur triangle bougé = valeur triangle immobile sur resultat 7 ou 8
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called right after couleur1 is set, and couleur
                            ' is tested right after the call. Moving either assignment would make
                            ' the test use a stale colour.
                            couleur_triangle()
                            ' The tile must end up 30 pixels to the right of ctrl on the same row,
                            ' within 10 pixels on each axis. Example: ctrl is at Left 200, Top 100
                            ' and the drop is at Left 236, Top 95. That gives 236 - 230 = 6 and 95
                            ' - 100 = -5, both in range, so the tile snaps to Left 230, Top 100.
                            If triangle39_1.Top - ctrl.Top <= 10 And
                               triangle39_1.Top - ctrl.Top >= -10 And
                               triangle39_1.Left - (ctrl.Left + 30) <= 10 And
                               triangle39_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this d side only colour codes 1 and 4 are accepted. Code 4 is
                                ' accepted on every side checked in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre uses the same "coul…d" name as couleur1 did.
                                    ' chiffrage is called next, and its result in chiffred is
                                    ' saved as chiffre2d before any later call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Setting the exact coordinates matters for the searches that
                                    ' follow. Those compare positions with = rather than with the
                                    ' ±10 tolerance.
                                    triangle39_1.Top = ctrl.Top
                                    triangle39_1.Left = ctrl.Left + 30
                                    triangle39_1.Enabled = False
                                    ' The loops keep going after a snap. Another disabled tile
                                    ' within range of the new position would move the tile again
                                    ' and replace chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A touching side with a refused colour sends the tile back to
                                    ' the position of triangle39_2 and leaves at once. Because of
                                    ' that, no form opens and the counter does not change.
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next
        Next
        'rechercher resultat9 case 6
        If trg1 = 1 Then
            ' Runs only after a right-side snap. It looks for a second placed tile exactly 30
            ' pixels further right on the same row and reads that tile's g side.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                'couleur case g 
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here because triangle39_1 was just set to
                                ' exact coordinates. Example: with triangle39_1 at Left 230, Top
                                ' 100, only a tile at Left 260, Top 100 matches.
                                If triangle39_1.Left + 30 = ctrl2.Left And
                                triangle39_1.Top = ctrl2.Top Then
                                    ' The g side accepts codes 3 and 4. A match stores chiffre3g
                                    ' and sets trd1, which turns on row 2 of the form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so this rejection
                                        ' has to re-enable it. Otherwise it would stay disabled at
                                        ' its home position.
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        triangle39_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If
        'rechercher resultat9 case 3
        If trg1 = 1 Then
            ' Also runs only after a right-side snap, and checks for a placed tile directly below.
            ' That tile's Top must be exactly 53 pixels greater and its Left the same.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                'couleur triangle case h 
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle39_1.Top + 53 = ctrl3.Top And
                                triangle39_1.Left = ctrl3.Left Then
                                    ' Only codes 2 and 4 are accepted on an h side. A match stores
                                    ' chiffre4h and sets trh1 for row 3 of the form.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        triangle39_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If
        'rechercher disparition ss triangle
        For h = 1 To 61
            ' Step 2 from 1 gives the odd suffixes 1, 3 and 5, the group triangle39_1 belongs to.
            ' A disabled odd tile at exactly the same spot means the place is taken, so the drop
            ' is undone.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle39_1 is itself disabled once it snaps, and it always shares
                            ' its own position. The name check keeps it from counting as an
                            ' overlap with itself.
                            If triangle39_1.Top = ctrl4.Top And
                            triangle39_1.Left = ctrl4.Left And
                                Not ctrl4.Name = "triangle39_1" Then
                                triangle39_1.Enabled = True
                                triangle39_1.Top = triangle39_2.Top
                                triangle39_1.Left = triangle39_2.Left
                                triangle39_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next



        ' Only reached when no rejection or overlap ended the handler. A new calculseul instance
        ' is created and shown for each accepted right-side placement.
        If trg1 = 1 Then
            Dim calul1 = New calculseul()
            calul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sign: 1 is +, 2 is -, 3 is x and 4 is :. For any other value,
            ' row 1 gets neither numbers nor a sign.
            If operation = 1 Then
                calul1.chiffre1.Text = chiffre2d
                calul1.chiffre2.Text = chiffre1g
                calul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger value goes first so the result is not negative.
                ' Example: chiffre2d = 4 and chiffre1g = 6 give 6 - 4. When the two are equal,
                ' chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calul1.chiffre1.Text = chiffre2d
                    calul1.chiffre2.Text = chiffre1g

                Else
                    calul1.chiffre1.Text = chiffre1g
                    calul1.chiffre2.Text = chiffre2d
                End If
                calul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. Either order is equally likely, and a multiplication gives the same
                ' product both ways.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calul1.chiffre1.Text = chiffre2d
                    calul1.chiffre2.Text = chiffre1g
                Else
                    calul1.chiffre1.Text = chiffre1g
                    calul1.chiffre2.Text = chiffre2d
                End If
                calul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger value is put first, the same way as for subtraction.
                If chiffre2d > chiffre1g Then
                    calul1.chiffre1.Text = chiffre2d
                    calul1.chiffre2.Text = chiffre1g
                Else
                    calul1.chiffre1.Text = chiffre1g
                    calul1.chiffre2.Text = chiffre2d
                End If

                calul1.signe1.Text = ":"

            End If




            ' Row 2 pairs the right neighbour's g value with chiffre1d. The same four operation
            ' cases decide the sign and the order.
            If trd1 = 1 Then
                If operation = 1 Then
                    calul1.chiffre3.Text = chiffre3g
                    calul1.chiffre4.Text = chiffre1d
                    calul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calul1.chiffre3.Text = chiffre3g
                        calul1.chiffre4.Text = chiffre1d

                    Else
                        calul1.chiffre3.Text = chiffre1d
                        calul1.chiffre4.Text = chiffre3g
                    End If
                    calul1.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calul1.chiffre3.Text = chiffre3g
                        calul1.chiffre4.Text = chiffre1d
                    Else
                        calul1.chiffre3.Text = chiffre1d
                        calul1.chiffre4.Text = chiffre3g
                    End If
                    calul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calul1.chiffre3.Text = chiffre3g
                        calul1.chiffre4.Text = chiffre1d
                    Else
                        calul1.chiffre3.Text = chiffre1d
                        calul1.chiffre4.Text = chiffre3g
                    End If

                    calul1.signe2.Text = ":"

                End If
            End If


            ' Row 3 pairs the lower neighbour's h value with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calul1.chiffre5.Text = chiffre4h
                    calul1.chiffre6.Text = chiffre1b
                    calul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calul1.chiffre5.Text = chiffre4h
                        calul1.chiffre6.Text = chiffre1b
                    Else
                        calul1.chiffre5.Text = chiffre1b
                        calul1.chiffre6.Text = chiffre4h
                    End If
                    calul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calul1.chiffre5.Text = chiffre4h
                        calul1.chiffre6.Text = chiffre1b
                    Else
                        calul1.chiffre5.Text = chiffre1b
                        calul1.chiffre6.Text = chiffre4h
                    End If
                    calul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calul1.chiffre5.Text = chiffre4h
                        calul1.chiffre6.Text = chiffre1b
                    Else
                        calul1.chiffre5.Text = chiffre1b
                        calul1.chiffre6.Text = chiffre4h
                    End If
                    calul1.signe3.Text = ":"

                End If
            End If

            ' Rows with no neighbour get "/" in every cell, and their result box is disabled so
            ' nothing can be entered there.
            If trd1 = 0 Then
                calul1.chiffre3.Text = "/"
                calul1.chiffre4.Text = "/"
                calul1.resultat2.Text = "/"
                calul1.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calul1.chiffre5.Text = "/"
                calul1.chiffre6.Text = "/"
                calul1.resultat3.Text = "/"
                calul1.resultat3.Enabled = False

            End If
            ' The total is blanked only when both extra rows are missing. With row 1 alone there
            ' is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calul1.total.Text = "/"
                calul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used number gets a prefix label. For example,
            ' nombrechiffre 3 shows "3 x". Labels m3 to m6 are set only for rows that are filled.
            If chiffremultiple = 1 Then
                calul1.m1.Text = nombrechiffre & " x"
                calul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calul1.m3.Text = nombrechiffre & " x"
                    calul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calul1.m5.Text = nombrechiffre & " x"
                    calul1.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If


        'rechercher resultat8 case 5
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'valeur triangle bougé = valeur triangle immobile sur resultat 7 ou 8
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 pixels to the left of ctrl, within ±10 pixels.
                                ' Example: ctrl at Left 200 and a drop at Left 175 give 175 - 170
                                ' = 5, so the tile snaps to Left 170.
                                If triangle39_1.Top - ctrl.Top <= 10 And
                               triangle39_1.Top - ctrl.Top >= -10 And
                               triangle39_1.Left - (ctrl.Left - 30) <= 10 And
                               triangle39_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g side accepts codes 3 and 4. The value is saved as
                                    ' chiffre2g and later paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_1.Top = ctrl.Top

                                        triangle39_1.Left = ctrl.Left - 30
                                        triangle39_1.Enabled = False
                                        trg2 = 1
                                        ' In this handler, gauche is set only on this
                                        ' left-placement path, and it is never reset here.
                                        gauche = 1


                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' After a left snap, this looks for a placed tile exactly 30 pixels further left and
            ' reads its d side, which accepts codes 1 or 4.
            If trg2 = 1 Then
                'rechercher resultat8 case 2
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    'couleur case d 
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_1.Left - 30 = ctrl2.Left And
                                triangle39_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The same undo as in the other neighbour checks:
                                            ' return home, re-enable, and stop without opening a
                                            ' form.
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Checks the tile directly below, as in the right placement. The result goes into the
            ' same shared chiffre4h field.
            If trg2 = 1 Then
                'rechercher resultat8 case 11
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    'couleur triangle case h 
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle39_1.Top + 53 = ctrl3.Top And
                                triangle39_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'rechercher disparition ss triangle

            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_1.Top = ctrl4.Top And
                                triangle39_1.Left = ctrl4.Left And
                                Not ctrl4.Name = "triangle39_1" Then
                                    triangle39_1.Enabled = True
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Builds the form the same way as the right placement, but row 1 pairs chiffre2g with
            ' chiffre1d and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calul2 = New calculseul()
                calul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calul2.chiffre1.Text = chiffre2g
                    calul2.chiffre2.Text = chiffre1d
                    calul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction and division the larger operand goes first. On a tie,
                    ' chiffre1d goes first.
                    If chiffre2g > chiffre1d Then
                        calul2.chiffre1.Text = chiffre2g
                        calul2.chiffre2.Text = chiffre1d

                    Else
                        calul2.chiffre1.Text = chiffre1d
                        calul2.chiffre2.Text = chiffre2g
                    End If
                    calul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calul2.chiffre1.Text = chiffre2g
                        calul2.chiffre2.Text = chiffre1d
                    Else
                        calul2.chiffre1.Text = chiffre1d
                        calul2.chiffre2.Text = chiffre2g
                    End If
                    calul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calul2.chiffre1.Text = chiffre2g
                        calul2.chiffre2.Text = chiffre1d
                    Else
                        calul2.chiffre1.Text = chiffre1d
                        calul2.chiffre2.Text = chiffre2g
                    End If

                    calul2.signe1.Text = ":"

                End If


                ' Row 2 is filled only when a second tile sits directly to the left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calul2.chiffre3.Text = chiffre3d
                        calul2.chiffre4.Text = chiffre1g
                        calul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calul2.chiffre3.Text = chiffre3d
                            calul2.chiffre4.Text = chiffre1g

                        Else
                            calul2.chiffre3.Text = chiffre1g
                            calul2.chiffre4.Text = chiffre3d
                        End If
                        calul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calul2.chiffre3.Text = chiffre3d
                            calul2.chiffre4.Text = chiffre1g
                        Else
                            calul2.chiffre3.Text = chiffre1g
                            calul2.chiffre4.Text = chiffre3d

                        End If
                        calul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calul2.chiffre3.Text = chiffre3d
                            calul2.chiffre4.Text = chiffre1g
                        Else
                            calul2.chiffre3.Text = chiffre1g
                            calul2.chiffre4.Text = chiffre3d

                        End If

                        calul2.signe2.Text = ":"

                    End If
                End If

                ' Row 3 reads the lower neighbour's value, as for the right placement.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calul2.chiffre5.Text = chiffre4h
                        calul2.chiffre6.Text = chiffre1b
                        calul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calul2.chiffre5.Text = chiffre4h
                            calul2.chiffre6.Text = chiffre1b
                        Else
                            calul2.chiffre5.Text = chiffre1b
                            calul2.chiffre6.Text = chiffre4h
                        End If
                        calul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calul2.chiffre5.Text = chiffre4h
                            calul2.chiffre6.Text = chiffre1b
                        Else
                            calul2.chiffre5.Text = chiffre1b
                            calul2.chiffre6.Text = chiffre4h

                        End If
                        calul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calul2.chiffre5.Text = chiffre4h
                            calul2.chiffre6.Text = chiffre1b
                        Else
                            calul2.chiffre5.Text = chiffre1b
                            calul2.chiffre6.Text = chiffre4h

                        End If

                        calul2.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are blanked and disabled in the same way as for the first form.
                If trd2 = 0 Then
                    calul2.chiffre3.Text = "/"
                    calul2.chiffre4.Text = "/"
                    calul2.resultat2.Text = "/"
                    calul2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calul2.chiffre5.Text = "/"
                    calul2.chiffre6.Text = "/"
                    calul2.resultat3.Text = "/"
                    calul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calul2.total.Text = "/"
                    calul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calul2.m1.Text = nombrechiffre & " x"
                    calul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calul2.m3.Text = nombrechiffre & " x"
                        calul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calul2.m5.Text = nombrechiffre & " x"
                        calul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        'rechercher resultat8 case 13
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'valeur triangle bougé = valeur triangle immobile sur resultat 7 ou 8
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 to the gap aims for a Top exactly 53 pixels above
                                ' ctrl. Example: ctrl at Top 200 and a drop at Top 150 give 150 -
                                ' 200 + 53 = 3, which is in range. The tile then snaps to Top 147
                                ' with the same Left as ctrl, within ±10.
                                If triangle39_1.Top - ctrl.Top + 53 <= 10 And
                               triangle39_1.Top - ctrl.Top + 53 >= -10 And
                               triangle39_1.Left - ctrl.Left <= 10 And
                               triangle39_1.Left - ctrl.Left >= -10 Then
                                    ' ctrl's h side faces this tile's bottom, so it accepts codes
                                    ' 2 or 4, and the value is later paired with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle39_1.Top = ctrl.Top - 53
                                        triangle39_1.Left = ctrl.Left
                                        triangle39_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' After snapping above a tile, this checks for a placed tile exactly 30 pixels to the
            ' left and reads its d side.
            If trg3 = 1 Then
                'rechercher resultat8 case 9
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    'couleur case d 
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_1.Left - 30 = ctrl2.Left And
                                triangle39_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If



            ' This checks a placed tile exactly 30 pixels to the right and its g side, which
            ' accepts codes 3 or 4.
            If trg3 = 1 Then
                'rechercher resultat8 case 11
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    'couleur case g 
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle39_1.Left + 30 = ctrl3.Left And
                                triangle39_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'rechercher disparition ss triangle
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_1.Top = ctrl4.Top And
                                triangle39_1.Left = ctrl4.Left And
                                Not ctrl4.Name = "triangle39_1" Then
                                    triangle39_1.Enabled = True
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row 1 of this form pairs chiffre2h from the tile below with chiffre1b.
            If trg3 = 1 Then
                Dim calul3 = New calculseul()
                calul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calul3.chiffre1.Text = chiffre2h
                    calul3.chiffre2.Text = chiffre1b
                    calul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calul3.chiffre1.Text = chiffre2h
                        calul3.chiffre2.Text = chiffre1b

                    Else
                        calul3.chiffre1.Text = chiffre1b
                        calul3.chiffre2.Text = chiffre2h
                    End If
                    calul3.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calul3.chiffre1.Text = chiffre2h
                        calul3.chiffre2.Text = chiffre1b
                    Else
                        calul3.chiffre1.Text = chiffre1b
                        calul3.chiffre2.Text = chiffre2h
                    End If
                    calul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calul3.chiffre1.Text = chiffre2h
                        calul3.chiffre2.Text = chiffre1b
                    Else
                        calul3.chiffre1.Text = chiffre1b
                        calul3.chiffre2.Text = chiffre2h
                    End If
                    calul3.signe1.Text = ":"

                End If


                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g, in the same way as
                ' the left placement.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calul3.chiffre3.Text = chiffre3d
                        calul3.chiffre4.Text = chiffre1g
                        calul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calul3.chiffre3.Text = chiffre3d
                            calul3.chiffre4.Text = chiffre1g

                        Else
                            calul3.chiffre3.Text = chiffre1g
                            calul3.chiffre4.Text = chiffre3d
                        End If
                        calul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calul3.chiffre3.Text = chiffre3d
                            calul3.chiffre4.Text = chiffre1g
                        Else
                            calul3.chiffre3.Text = chiffre1g
                            calul3.chiffre4.Text = chiffre3d

                        End If
                        calul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calul3.chiffre3.Text = chiffre3d
                            calul3.chiffre4.Text = chiffre1g
                        Else
                            calul3.chiffre3.Text = chiffre1g
                            calul3.chiffre4.Text = chiffre3d

                        End If

                        calul3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calul3.chiffre5.Text = chiffre4h
                        calul3.chiffre6.Text = chiffre1b
                        calul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calul3.chiffre5.Text = chiffre4h
                            calul3.chiffre6.Text = chiffre1b
                        Else
                            calul3.chiffre5.Text = chiffre1b
                            calul3.chiffre6.Text = chiffre4h
                        End If
                        calul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calul3.chiffre5.Text = chiffre4h
                            calul3.chiffre6.Text = chiffre1b
                        Else
                            calul3.chiffre5.Text = chiffre1b
                            calul3.chiffre6.Text = chiffre4h

                        End If
                        calul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calul3.chiffre5.Text = chiffre4h
                            calul3.chiffre6.Text = chiffre1b
                        Else
                            calul3.chiffre5.Text = chiffre1b
                            calul3.chiffre6.Text = chiffre4h

                        End If

                        calul3.signe3.Text = ":"

                    End If
                End If
                ' The empty-row handling is the same as for the other two forms.
                If trd3 = 0 Then
                    calul3.chiffre3.Text = "/"
                    calul3.chiffre4.Text = "/"
                    calul3.resultat2.Text = "/"
                    calul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calul3.chiffre5.Text = "/"
                    calul3.chiffre6.Text = "/"
                    calul3.resultat3.Text = "/"
                    calul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calul3.total.Text = "/"
                    calul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calul3.m1.Text = nombrechiffre & " x"
                    calul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calul3.m3.Text = nombrechiffre & " x"
                        calul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calul3.m5.Text = nombrechiffre & " x"
                        calul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The counter goes up once per accepted drop, whichever placement succeeded. Every
        ' rejection or overlap leaves through Exit Sub before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no snap at all, the tile goes back to the position of triangle39_2. Its Enabled
        ' state is left unchanged here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_1.Top = triangle39_2.Top
            triangle39_1.Left = triangle39_2.Left
        End If
    End Sub
End Class
