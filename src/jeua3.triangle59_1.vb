' Handles the release of the draggable piece triangle59_1 on Panel1. A right click swaps it for
' triangle59_2. Otherwise the code tries three placements in order, each only if the earlier ones
' did not snap: beside the right of a placed even-numbered triangle, beside its left, then above
' it. Each placement checks colour codes through couleur_triangle and reads side values through
' chiffrage into shared form fields, then checks the further neighbours and rejects any overlap
' with a placed odd-numbered triangle. A successful snap opens a calculseul window filled with one
' to three operand rows chosen by operation. Every rejection sends the piece back to
' triangle59_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The handler returns nothing. Its outcome is the new position and Enabled state of
    ''' triangle59_1, the shared chiffre and flag fields, and any calculseul window it opens. Each
    ''' Exit Sub below leaves the piece on triangle59_2's position, and no window has been opened at
    ''' that point.
    ''' </summary>
    Private Sub triangle59_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_1.MouseUpEvent
        ' Exit Sub follows, so a right click runs no placement check below against triangle59_1's
        ' current position.
        If (e.button = 2) Then 'click droit
            ' The right click swaps the visible piece: this one is hidden and triangle59_2 is
            ' shown in its place.
            triangle59_1.Visible = False
            triangle59_2.Visible = True
            ' BringToFront keeps triangle59_2 above the other Panel1 controls, so it is visible
            ' and receives the next clicks.
            triangle59_2.BringToFront()
            ' Even if triangle59_1 is still near a slot, nothing is placed and the counter is left
            ' unchanged.
            Exit Sub
        End If
        If (e.button = 1) Then 'click gauche dela souris
            ' Only a left release clears _mouseDown. A button value other than 1 or 2 goes on to
            ' the placement checks with _mouseDown unchanged.
            _mouseDown = False
        End If

        ' The nine flags are, for mode 1 (right of a target), mode 2 (left of it) and mode 3
        ' (above it), the main snap g, the horizontal neighbour d and the vertical neighbour h.
        ' They are reset on every release so a previous drop leaves nothing behind.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own side values are fixed at 1, 3 and 9. In the forms, chiffre1g is paired
        ' with a neighbour's d value, chiffre1d with a g value, and chiffre1b with an h value.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1b = 9
        ' The candidate targets are every control named triangle{1..61}_{2,4,6}. Each name is
        ' found by scanning all of Panel1.Controls, which makes 183 scans per loop.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A target must be disabled, which is how a placed piece is marked. Its
                        ' Top must also lie more than one triangle1_1 height above socle1's Top.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter prefix "triangle", so
                            ' "triangle12_4" gives "coul12_4d". couleur_triangle runs for every
                            ' matching target, even one far from the drop point, and couleur is
                            ' tested right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must lie within 10 pixels on both axes of the slot 30
                            ' pixels right of the target. Example: with the target at Left 200,
                            ' Top 100 and a drop at Left 236, Top 95, the offsets are 6 and -5, so
                            ' the piece snaps to Left 230, Top 100.
                            If triangle59_1.Top - ctrl.Top <= 10 And triangle59_1.Top - ctrl.Top >= -10 And triangle59_1.Left - (ctrl.Left + 30) <= 10 And triangle59_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side any couleur from 1 to 4 is accepted. Any other
                                ' value rejects the drop and ends the handler before modes 2 and 3
                                ' are tried.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The side name is passed to chiffrage through chiffre, and
                                    ' the result is read from chiffred. It is copied into
                                    ' chiffre2d at once because later chiffrage calls reuse these
                                    ' shared fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_1.Top = ctrl.Top
                                    triangle59_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' the loops apply to targets. For this reason the later
                                    ' rejections set Enabled back to True.
                                    triangle59_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece returns to triangle59_2's position,
                                    ' and Enabled is not changed here.
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-neighbour check needs exact equality, which works because the snap aligned the
        ' piece on the target's grid. A placed even triangle 30 pixels to the right on the same
        ' Top must show couleur 3 or 4 on its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' The neighbour's colour code uses the g suffix, so "triangle15_2"
                                ' looks up "coul15_2g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle59_1.Left + 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' row of the form. trd1 enables that row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection undoes the snap: the position is reset and the
                                        ' piece is re-enabled so that it no longer counts as
                                        ' placed.
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        triangle59_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Vertical neighbour: a placed even triangle exactly 53 pixels below on the same Left must
        ' show couleur 2 or 4 on its h side. A match stores chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle59_1.Top + 53 = ctrl3.Top And triangle59_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three modes and is always
                                        ' paired with chiffre1b in the third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the right neighbour, a wrong h colour undoes the
                                        ' snap and re-enables the piece.
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        triangle59_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over triangles with odd suffixes 1, 3 and 5. If a placed one sits at
        ' exactly the same Top and Left, the drop is undone. The check runs whether or not mode 1
        ' snapped and compares against wherever the piece now is.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' triangle59_1 itself has suffix 1 and is disabled after a snap, so
                            ' the name test stops it from matching its own position.
                            If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                triangle59_1.Enabled = True
                                triangle59_1.Top = triangle59_2.Top
                                triangle59_1.Left = triangle59_2.Left
                                triangle59_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        If trg1 = 1 Then 'pour fair just ela calcul j'utilise la fontion randomize qui dimiique rnd la doitribution elunombre dapsue elun tirage enathroie 

            ' A successful mode-1 snap opens a new calculseul window. Each matched neighbour fills
            ' one more operand row, and the row count is decided by trd1 and trh1.
            Dim calculseul1 As calculseul = New calculseul()
            calculseul1.Show()
            ' operation selects the arithmetic: 1 adds in a fixed order, 2 subtracts and 4 divides
            ' with the operand that compares greater placed first, and 3 multiplies in random
            ' order. Example for 2: chiffre2d 7 and chiffre1g 1 give "7 - 1".
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' When the two values compare equal, the Else branch puts this piece's value
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with about equal
                ' chance. A result of 1 puts the neighbour's value first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = ":"

            End If
            ' The second row exists only when the right neighbour matched. It pairs chiffre3g with
            ' chiffre1d, using the same four operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If

                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' This draw is independent of the first row's draw, so the two rows may be
                    ' ordered differently.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If

                    calculseul1.signe2.Text = ":"

                End If

            End If
            ' The third row comes from the vertical neighbour and pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If

                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' A third independent order is drawn for the vertical pair.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If

                    calculseul1.signe3.Text = ":"

                End If
            End If
            ' A row with no neighbour shows "/" in its operands and answer. Its answer box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' With only the first row present, the total box is also filled with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a filled row gets the label nombrechiffre
            ' followed by " x". Rows 2 and 3 are labelled only if their neighbours matched.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        'Calcul  au milieu

        If trg1 = 0 Then

            ' Mode 2 runs only when mode 1 did not snap. The drop must lie within 10 pixels of the
            ' slot 30 pixels left of a target whose g side has couleur 3 or 4. Example: with the
            ' target at Left 200, Top 100 and a drop at Left 165, Top 108, the offsets are -5 and
            ' 8, so the piece snaps to Left 170.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle59_1.Top - ctrl.Top <= 10 And triangle59_1.Top - ctrl.Top >= -10 And triangle59_1.Left - (ctrl.Left - 30) <= 10 And triangle59_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here only couleur 3 or 4 is accepted. Any other value
                                    ' returns the piece home and skips mode 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_1.Top = ctrl.Top
                                        triangle59_1.Left = ctrl.Left - 30
                                        triangle59_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this mode and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Left neighbour: a placed even triangle exactly 30 pixels further left on the same
            ' Top must show couleur 1 to 4 on its d side. Its value goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_1.Left - 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A failed neighbour undoes the mode-2 snap in the
                                            ' same way as in mode 1.
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The vertical neighbour is checked as in mode 1, with the 53-pixel offset and couleur
            ' 2 or 4 on the h side.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle59_1.Top + 53 = ctrl3.Top And triangle59_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check. If mode 2 did not snap, it tests the unchanged drop position
            ' again.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                    triangle59_1.Enabled = True
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    triangle59_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for mode 2 pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then


                Dim calculseul2 As calculseul = New calculseul()
                calculseul2.Show()

                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If

                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The random order for multiplication works as in mode 1, with 1 putting the
                    ' neighbour's value first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If

                    calculseul2.signe1.Text = ":"

                End If
                ' Row 2 here uses the left neighbour's d value against this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If

                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If
                        calculseul2.signe2.Text = ":"

                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If

                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If

                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If

                        calculseul2.signe3.Text = ":"

                    End If

                End If
                ' Placeholders and disabled boxes follow the same rules as the first window,
                ' driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The multiplier labels follow the mode-2 flags.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        'Calcul  a separartions fevriers 10
        If trg1 = 0 And trg2 = 0 Then

            ' Mode 3 runs only when neither earlier mode snapped. The piece goes 53 pixels above a
            ' target whose h side has couleur 2 or 4. Example: with the target at Top 200, Left
            ' 150 and a drop at Top 152, Left 155, the offsets are 5 and 5, so the piece snaps to
            ' Top 147, Left 150.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 turns the test into the distance from the slot above
                                ' the target, not from the target itself.
                                If triangle59_1.Top - ctrl.Top + 53 <= 10 And triangle59_1.Top - ctrl.Top + 53 >= -10 And triangle59_1.Left - ctrl.Left <= 10 And triangle59_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle59_1.Top = ctrl.Top - 53
                                        triangle59_1.Left = ctrl.Left
                                        triangle59_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour of the snapped piece: the d side may have couleur 1 to 4, and its
            ' value goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_1.Left - 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Right neighbour: the g side needs couleur 3 or 4 and stores chiffre3g. A match here
            ' sets trd3, the same flag the left neighbour sets.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_1.Left + 30 = ctrl3.Left And triangle59_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for the mode-3 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                    triangle59_1.Enabled = True
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    triangle59_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The mode-3 window's first row pairs chiffre2h with chiffre1b, and its second row
            ' pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then


                Dim calculseul3 As calculseul = New calculseul()
                calculseul3.Show()

                If operation = 1 Then

                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If

                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' As in the other modes, a 1 keeps the neighbour's value first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If

                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If

                    calculseul3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If

                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If

                        calculseul3.signe2.Text = ":"

                    End If

                End If
                ' The third row depends on trh3, which is read here the same way as trh1 and trh2
                ' are read in the other windows.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If

                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If

                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If

                        calculseul3.signe3.Text = ":"

                    End If

                End If
                ' Unmatched rows get "/" placeholders and disabled boxes, as in the other windows.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The multiplier labels are applied per row according to the mode-3 flags.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The counter goes up once per release that snapped in any mode, whatever the neighbour
        ' results were, and compteur displays the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' When no mode snapped, the piece returns to triangle59_2's position, and its Enabled
        ' state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_1.Top = triangle59_2.Top
            triangle59_1.Left = triangle59_2.Left

        End If
    End Sub

End Class
