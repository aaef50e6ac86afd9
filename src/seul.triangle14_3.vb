' Handles the mouse release of the tile triangle14_3 on Panel1. The right button swaps it for
' triangle14_4. Otherwise the handler tries to snap the tile beside or on top of a tile that is
' already placed, in a fixed order: to the right of one, then to the left of one, then above one,
' each within 10 pixels, and the first attempt that snaps skips the others. After snapping it
' looks for further placed neighbours, checks each touching side through couleur_triangle and
' reads its number through chiffrage; a wrong side or an overlap with an odd-index tile sends the
' tile back to the position of triangle14_2. A successful placement opens a calculseul form with
' up to three number pairs, each with the sign picked by operation, and raises the placed-tile
' counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each button release over triangle14_3. It ends in one of four ways: the tile is
    ''' swapped, the drop is rejected and the tile goes back to triangle14_2, the tile snaps and a
    ''' calculseul form opens, or nothing was near enough and the tile is also returned to
    ''' triangle14_2.
    ''' </summary>
    Private Sub triangle14_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_3.MouseUpEvent

        ' The right button swaps this tile for triangle14_4 and brings that one to the front. The
        ' handler leaves here, so the placement checks below do not run for triangle14_3.
        If e.button = 2 Then
            triangle14_3.Visible = False
            triangle14_4.Visible = True
            triangle14_4.BringToFront()
            Exit Sub
        End If


        ' A left-button release ends the drag, so _mouseDown is cleared. Any other button leaves
        ' the flag as it is and still goes through the placement checks.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' Each attempt has its own three flags. trg marks that the tile snapped, trd that a side
        ' neighbour matched and trh that a neighbour below matched; suffix 1, 2 and 3 stand for
        ' the right-of, left-of and above attempts. Clearing them first matters because the second
        ' and third attempts only run while trg1 and trg2 are still 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers this tile puts into the sums. Each one is paired with the number
        ' read from the tile it touches, for example chiffre1g = 9 against chiffre2d from a tile
        ' on its left.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 6

        ' First attempt. It looks for a placed (disabled) tile with an even index 2, 4 or 6 whose
        ' Top lies above socle1.Top minus one tile height, and tests whether triangle14_3 was
        ' dropped just to the right of it.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' Builds names such as "triangle5_4". With a from 1 to 61 and b from 2, 4 or 6,
                ' that is 183 names, and each one is compared with every control in Panel1.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d". couleur_triangle is called
                            ' with that key in couleur1, and the test below reads couleur after
                            ' the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            Call couleur_triangle()

                            ' Snap window: both offsets must be within ±10 pixels of the slot 30
                            ' pixels right of ctrl, on the same Top. Example: ctrl at Left 100,
                            ' Top 200 and a drop at Left 135, Top 205 give 135 - 130 = 5 and 205 -
                            ' 200 = 5, so the tile snaps to Left 130, Top 200.
                            If triangle14_3.Top - ctrl.Top <= 10 And triangle14_3.Top - ctrl.Top >= -10 And triangle14_3.Left - (ctrl.Left + 30) <= 10 And triangle14_3.Left - (ctrl.Left + 30) >= -10 Then
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage gets the same key through chiffre. Its answer for
                                    ' this side is read from chiffred and kept in chiffre2d, which
                                    ' fills the first row of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    triangle14_3.Top = ctrl.Top
                                    triangle14_3.Left = ctrl.Left + 30

                                    ' Disabling the tile marks it as placed. Every scan in this
                                    ' handler counts disabled controls as tiles on the board,
                                    ' which is why the overlap scan further down has to skip this
                                    ' tile's own name.
                                    triangle14_3.Enabled = False
                                    trg1 = 1
                                Else

                                    ' A wrong side value rejects the drop at once. The tile goes
                                    ' back to triangle14_2's position and stays draggable, because
                                    ' Enabled is cleared only on a match. No form opens and the
                                    ' counter does not move.
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right of the new position, a placed even-index tile exactly 30 pixels further right on
        ' the same Top must match on its "g" key (couleur 1 or 4). The comparison is exact because
        ' the tile has just been aligned, and this scan has no socle1 height limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                If triangle14_3.Left + 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        triangle14_3.Enabled = True
                                        Exit Sub
                                    End If



                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Below the new position, a placed even-index tile at exactly Top + 53 and the same Left
        ' is checked on its "h" key. couleur 3 or 4 stores its number in chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                Call couleur_triangle()

                                If triangle14_3.Top + 53 = ctrl3.Top And triangle14_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        triangle14_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' Overlap guard: the drop is rejected if a placed tile with an odd index 1, 3 or 5 already
        ' sits at exactly this Top and Left. The name test is needed because triangle14_3 is
        ' itself odd-indexed and has just been disabled, so it would otherwise always match
        ' itself. This scan runs even when nothing snapped, and then it tests the raw drop
        ' position.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                triangle14_3.Enabled = True
                                triangle14_3.Top = triangle14_2.Top
                                triangle14_3.Left = triangle14_2.Left
                                triangle14_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A snap happened. A new calculseul form is shown, Timer2 is started and valide is set to
        ' "1". The first row pairs chiffre2d from the tile it snapped to with this tile's
        ' chiffre1g.
        If trg1 = 1 Then

            Dim calcul1 As calculseul
            calcul1 = New calculseul
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign. 1 gives "+"; 2 gives "-" and 4 gives ":", both with the
            ' value that compares greater written first; 3 gives "x" with the order left to
            ' chance.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Example with chiffre1g = 9: chiffre2d = 12 gives 12 - 9. For chiffre2d = 9 the
                ' test 9 > 9 fails and the else branch writes 9 first anyway, so equal values read
                ' 9 - 9.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else


                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Int(2 * Rnd() + 1) is always 1 or 2, because Rnd returns a value from 0 up to
                ' but not including 1. Randomize reseeds from the system timer on every call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same larger-first order, so chiffre2d = 3 against 9 reads 9 :
                ' 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else


                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = ":"
            End If


            ' The second row exists only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this tile's chiffre1d under the same sign rules.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' The third row exists only when the tile below matched. It pairs chiffre4h with
            ' chiffre1b under the same sign rules.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' A row with no matching neighbour shows "/" and its result box is disabled. With
            ' neither extra row present the total box is disabled too, leaving only the first row
            ' to answer.
            If trd1 = 0 Then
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
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, m1 and m2 get their Text set to nombrechiffre followed by
            ' " x", and so do m3 to m6 but only for rows that were filled. For nombrechiffre 3
            ' each of them reads "3 x".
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

        ' Second attempt, tried only when the tile did not snap right of anything. It looks for a
        ' placed tile that the drop sits just left of, within ±10 pixels of ctrl.Left - 30 on the
        ' same row, and tests ctrl's "g" key against couleur 1 or 4.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Example: ctrl at Left 100 and a drop at Left 64 give 64 - 70 =
                                ' -6, inside the window, so the tile snaps to Left 70 and ctrl's
                                ' Top.
                                If triangle14_3.Top - ctrl.Top <= 10 And triangle14_3.Top - ctrl.Top >= -10 And triangle14_3.Left - (ctrl.Left - 30) <= 10 And triangle14_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle14_3.Top = ctrl.Top
                                        triangle14_3.Left = ctrl.Left - 30

                                        triangle14_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left of the new position, a placed tile exactly 30 pixels further left on the same
            ' Top is checked on its "d" key. couleur 2 or 4 stores chiffre3d and sets trd2; any
            ' other value sends the tile back and re-enables it.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle14_3.Left - 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Below the tile, the same exact test as in the first attempt (Top + 53, same Left,
            ' "h" key) fills chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If triangle14_3.Top + 53 = ctrl3.Top And triangle14_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' The same odd-index overlap guard as in the first attempt, needed for the same
            ' reason: triangle14_3 is disabled once it snaps here.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                    triangle14_3.Enabled = True
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    triangle14_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Second form, mirrored from the first. The first row pairs chiffre2g from the tile on
            ' the right with this tile's chiffre1d, and the second row pairs chiffre3d with
            ' chiffre1g.
            If trg2 = 1 Then
                Dim calcul2 As calculseul
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example with chiffre1d = 6: chiffre2g = 8 reads 8 - 6, and chiffre2g = 5
                    ' reads 6 - 5.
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
                    mul = Int((2 * Rnd()) + 1)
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


                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Against chiffre1g = 9, a neighbour value of 11 reads 11 - 9 and a value
                        ' of 7 reads 9 - 7.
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' As on the first form, rows with no neighbour show "/" and their result boxes,
                ' and if both are missing the total, are disabled.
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

        ' Third attempt, tried only when neither side snap worked. The tile is tested as resting
        ' on top of a placed tile, 53 pixels above it in the same column, using ctrl's "h" key
        ' with couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                Call couleur_triangle()

                                ' Top - ctrl.Top + 53 is the vertical distance from the slot 53
                                ' pixels above ctrl. Example: ctrl.Top = 300 and a drop at Top 250
                                ' give 250 - 300 + 53 = 3, inside ±10, so the tile snaps to Top
                                ' 247 at ctrl.Left.
                                If triangle14_3.Top - ctrl.Top + 53 <= 10 And triangle14_3.Top - ctrl.Top + 53 >= -10 And triangle14_3.Left - ctrl.Left <= 10 And triangle14_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh
                                        triangle14_3.Top = ctrl.Top - 53
                                        triangle14_3.Left = ctrl.Left
                                        triangle14_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From the raised position, a placed tile exactly 30 pixels to the left is checked on
            ' its "d" key and stores chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()
                                    If triangle14_3.Left - 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed tile exactly 30 pixels to the right is checked on its "g" key. It fills
            ' chiffre3g and sets the same trd3 flag as the left-hand check.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle14_3.Left + 30 = ctrl3.Left And triangle14_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The overlap guard runs again, with the tile now disabled at its raised spot, which
            ' is why its own name is excluded.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                    triangle14_3.Enabled = True
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    triangle14_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next


            ' Third form. The first row pairs chiffre2h from the tile underneath with this tile's
            ' chiffre1b.
            If trg3 = 1 Then


                Dim calcul3 As calculseul
                calcul3 = New calculseul
                calcul3.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' With chiffre1b = 6, a value of 10 from the tile below reads 10 - 6, and a
                    ' value of 2 reads 6 - 2.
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' The second row comes from the side neighbour found in this attempt and pairs
                ' chiffre3d with chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Rows with no neighbour show "/" and their result boxes are locked, the same as
                ' on the other two forms.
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

        ' Any of the three snaps counts as one placed tile, so compteurtriangle goes up by one and
        ' is shown in compteur. Every rejection has already left the handler through Exit Sub, so
        ' a rejected drop never reaches this counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

        ' No attempt snapped and no check rejected the drop, so the tile goes back to
        ' triangle14_2's position. It stays enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_3.Top = triangle14_2.Top
            triangle14_3.Left = triangle14_2.Left

        End If

    End Sub


End Class
