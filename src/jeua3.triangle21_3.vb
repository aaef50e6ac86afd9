' Handles the mouse release on the draggable piece triangle21_3 in Panel1. A right click swaps it
' for triangle21_4; any other release tries to attach it to a piece already placed. Three
' placement modes are tried in order: to the right of an anchor, to the left of an anchor, then
' above an anchor. Each accepted anchor triggers searches for two more neighbours. Colour codes
' come from couleur_triangle() and operand values from chiffrage(). A successful placement opens
' one calculseul form filled according to Operation and bumps the counter, while a mismatch, an
' exact overlap or no anchor at all sends the piece back to the position of triangle21_2.
Imports AxTransPicture.__TransPictureCtl_MouseDownEvent
Imports AxTransPicture.__TransPictureCtl_MouseUpEvent
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The tr* flags, the chiffre* operands and the couleur1/couleur and chiffre pairs are not
    ''' declared in this method. couleur_triangle() and chiffrage() are called with no arguments and
    ''' exchange data through those names, so each call overwrites what the previous drop left in
    ''' them.
    ''' </summary>
    Private Sub triangle21_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_3.MouseUpEvent
        ' After the right-click swap the handler returns, so the placement checks below do not run
        ' for triangle21_3.
        If e.button = 2 Then
            ' The right button hides this piece and shows triangle21_4 in its place. BringToFront
            ' puts triangle21_4 on top of any piece it overlaps.
            triangle21_3.Visible = False
            triangle21_4.Visible = True
            triangle21_4.BringToFront()
            Exit Sub
        End If
        ' At most one of these forms is created per call. calcul needs trg1 = 1, calcul2 is only
        ' reachable with trg1 = 0, and calcul3 only with trg1 and trg2 both 0.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' Button 2 has already returned above, so this only distinguishes the left button from any
        ' other button code, which leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every flag is cleared so that nothing from an earlier drop counts. trg1, trg2 and trg3
        ' record which placement mode found an anchor, and the matching trd and trh flags record
        ' the extra neighbours that fill the second and third rows of the calculation form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed operands of this piece. chiffre1g is paired with a value read from a
        ' neighbour's d side, chiffre1d with a neighbour's g side, and chiffre1b with the h side
        ' of the piece below.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1b = 7
        ' Each candidate name (suffixes 2, 4 and 6 for numbers 1 to 61) is compared against every
        ' control in Panel1, so the loop does about 183 passes over the panel's control list. Only
        ' names that exist match anything.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Only pieces already set down, which this handler marks by disabling
                        ' them, qualify as anchors. They must also sit higher than socle1.Top
                        ' minus the height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle" and,
                            ' because 12 exceeds what is left, keeps the whole suffix. For
                            ' example, "triangle14_2" gives "coul14_2d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set immediately before every couleur_triangle() call,
                            ' and couleur is tested right after it. The pair must stay in that
                            ' order.
                            couleur_triangle()
                            ' This accepts a drop within 10 pixels either way of the spot 30
                            ' pixels right of the anchor. For example, with an anchor at Left 100
                            ' and Top 200, a drop at Left 135 and Top 195 gives differences of 5
                            ' and -5, so the piece snaps to Left 130, Top 200.
                            If triangle21_3.Top - ctrl.Top <= 10 And triangle21_3.Top - ctrl.Top >= -10 And triangle21_3.Left - (ctrl.Left + 30) <= 10 And triangle21_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side passes with code 1 or 4. Every colour test in this
                                ' handler accepts 4 alongside the side-specific code (1 for d, 2
                                ' for g, 3 for h).
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the side to read, and chiffrage() is expected
                                    ' to leave the value in chiffred, which is copied right away
                                    ' before later calls reuse it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle21_3.Top = ctrl.Top
                                    triangle21_3.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed. That is the state all
                                    ' searches here look for on other pieces, and the neighbour
                                    ' failure paths below undo it.
                                    triangle21_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The first nearby anchor with a wrong colour ends the handler
                                    ' at once. The piece goes back to the position of
                                    ' triangle21_2, and no form is opened and no counter is
                                    ' changed.
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Because the piece has just been snapped, neighbours are matched on exact coordinates
        ' here, with no tolerance and no socle1 height filter.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with this piece at Left 130 and Top 200, only a
                                ' placed piece at exactly Left 160 and Top 200 is checked, and its
                                ' g side must be 2 or 4.
                                If triangle21_3.Left + 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g later goes into the second row of the form,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        ' Re-enabling undoes the placed mark set when the anchor
                                        ' was accepted, so the piece can be dragged again from its
                                        ' home position.
                                        triangle21_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The piece below is expected exactly 53 pixels lower at the same Left. For example, a
        ' piece at Top 200 and Left 130 looks for Top 253 and Left 130, and that piece's h side
        ' must be 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle21_3.Top + 53 = ctrl3.Top And triangle21_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row of the form, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        triangle21_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        'renvoi en haut
        For h = 1 To 61
            ' Odd suffixes 1, 3 and 5 are checked here. If any other disabled piece occupies
            ' exactly this position, the drop is undone. This check runs even when no anchor was
            ' found.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle21_3 has an odd suffix itself, and it is disabled after a
                            ' snap, so the name test stops it from matching itself.
                            If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.name <> "triangle21_3" Then
                                triangle21_3.Enabled = True
                                triangle21_3.Top = triangle21_2.Top
                                triangle21_3.Left = triangle21_2.Left
                                triangle21_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is shown before its labels are filled, so the row values appear as they are
        ' assigned.
        If trg1 = 1 Then

            calcul = New calculseul
            calcul.Show()
            ' Operation selects the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Each
            ' branch fills chiffre1 and chiffre2 with the anchor's value and this piece's matching
            ' operand.
            If Operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf Operation = 2 Then
                ' For subtraction, the larger value goes first. For example, 5 and 2 show as 5 -
                ' 2, and when the values are equal the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf Operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with even odds
                ' and picks which operand is written first. For example, Rnd 0.7 gives Int(2.4) =
                ' 2.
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
            ElseIf Operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If
            ' The second row is filled only when the right-hand neighbour was found. Its order
            ' rules match the first row, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If Operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf Operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf Operation = 3 Then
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
                ElseIf Operation = 4 Then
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
            ' The third row pairs the value below, chiffre4h, with chiffre1b using the same
            ' per-operation ordering.
            If trh1 = 1 Then
                If Operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf Operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf Operation = 3 Then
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
                ElseIf Operation = 4 Then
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

            ' A missing neighbour shows "/" in its operands and result, and disabling resultat2
            ' keeps that row from being answered.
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
            ' The total is blanked only when both extra rows are missing, leaving the first row as
            ' the only operation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, every operand label of a filled row gets nombrechiffre
            ' followed by " x". Blanked rows keep their m labels untouched.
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
        ' The second mode is tried only when no anchor was accepted in the first. It is the mirror
        ' case, where the piece sits 30 pixels left of an anchor whose g side must be 2 or 4.
        If trg1 = 0 Then
            'tri du cote droit de l'etape 1
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with an anchor at Left 100 and Top 200, a drop at
                                ' Left 75 and Top 208 gives differences of 5 and 8, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle21_3.Top - ctrl.Top <= 10 And triangle21_3.Top - ctrl.Top >= -10 And triangle21_3.Left - (ctrl.Left - 30) <= 10 And triangle21_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_3.Top = ctrl.Top
                                        triangle21_3.Left = ctrl.Left - 30
                                        triangle21_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is never cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The extra neighbour in this mode lies 30 pixels further left at the same Top, and
            ' its d side must be 1 or 4. A mismatch undoes the placement and re-enables the piece.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, with this piece at Left 70 and Top 200, the
                                    ' neighbour must be at exactly Left 40 and Top 200.
                                    If triangle21_3.Left - 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The lower neighbour test is the same as in the first mode: exactly 53 pixels down at
            ' the same Left, with the value left in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_3.Top + 53 = ctrl3.Top And triangle21_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-overlap check as in the first mode, run after the mode-two
            ' neighbour searches and before the form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.name <> "triangle21_3" Then
                                    triangle21_3.Enabled = True
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    triangle21_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this mode the first row pairs the anchor's g value, chiffre2g, with chiffre1d,
            ' the reverse sides of the first mode.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If Operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf Operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf Operation = 3 Then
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
                ElseIf Operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"

                End If
                ' The second row pairs the left neighbour's d value, chiffre3d, with chiffre1g.
                If trd2 = 1 Then
                    If Operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf Operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf Operation = 3 Then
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
                    ElseIf Operation = 4 Then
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

                ' The third row again uses chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If Operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf Operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf Operation = 3 Then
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
                    ElseIf Operation = 4 Then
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

                ' The blanking rules match calcul's: each missing row gets "/" and a disabled
                ' result, and the total is blanked when both are missing.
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
                ' The multiple prefix goes on row one and on whichever extra rows were filled.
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
        ' The third mode runs only after both side modes failed. The piece goes 53 pixels above an
        ' anchor whose h side must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            'tri de la partie haute de etape 1
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is on the drop offset plus 53. For example, with an
                                ' anchor at Top 300 and Left 100, a drop at Top 250 and Left 104
                                ' gives 250 - 300 + 53 = 3 and 4, both within 10, so the piece
                                ' snaps to Top 247, Left 100.
                                If triangle21_3.Top - ctrl.Top + 53 <= 10 And triangle21_3.Top - ctrl.Top + 53 >= -10 And triangle21_3.Left - ctrl.Left <= 10 And triangle21_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle21_3.Top = ctrl.Top - 53
                                        triangle21_3.Left = ctrl.Left
                                        triangle21_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here the extra neighbours are on both sides. The piece 30 pixels to the left is
            ' checked on its d side and sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_3.Left - 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The piece 30 pixels to the right is checked on its g side. Success also records
            ' chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_3.Left + 30 = ctrl3.Left And triangle21_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap check for the third mode, identical to the other two and run
            ' before calcul3 is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.name <> "triangle21_3" Then
                                    triangle21_3.Enabled = True
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    triangle21_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's h value, chiffre2h, with chiffre1b.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If Operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf Operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf Operation = 3 Then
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
                ElseIf Operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"

                End If
                ' The second row of calcul3 uses chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If Operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf Operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf Operation = 3 Then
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
                    ElseIf Operation = 4 Then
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

                ' This row is filled only if trh3 is 1, and this handler clears trh3 at the start
                ' of the call.
                If trh3 = 1 Then
                    If Operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf Operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf Operation = 3 Then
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
                    ElseIf Operation = 4 Then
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
                ' The same blanking rules as the other forms apply to calcul3's missing rows and
                ' total.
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
        ' The three trg flags are exclusive, so a successful drop raises compteurtriangle by
        ' exactly one and shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor in any mode, the piece returns to the position of triangle21_2. It was
        ' never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_3.Top = triangle21_2.Top
            triangle21_3.Left = triangle21_2.Left
        End If
    End Sub

End Class
