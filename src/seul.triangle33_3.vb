' Handles mouse release on tile triangle33_3 of the seul form. A right-click swaps the tile for
' triangle33_4; any other release tries to snap the tile onto an already placed tile in Panel1.
' Three attachment sides are tried in turn: to the right of a placed tile, then to its left, then
' above it. Each side checks the colour of the touching edge, then looks for further neighbours on
' the tile's other edges and checks those too. On a successful attachment a new calculseul window
' gets one arithmetic row per matched edge, Timer2 starts and the placed-tile counter grows; on a
' colour mismatch or an overlap the tile goes back to triangle33_2's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Every result is written to shared fields and to controls rather than returned, so the flag
    ''' and digit resets at the top must stay ahead of the scans that read them.
    ''' </summary>
    Private Sub triangle33_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_3.MouseUpEvent
        ' Button 2 is the right mouse button. It hides this tile and shows triangle33_4 in its
        ' place. The snap logic below does not run for this tile on a right-click.
        If e.button = 2 Then
            triangle33_3.Visible = False
            triangle33_4.Visible = True
            ' BringToFront draws triangle33_4 over any other control at the same spot in the
            ' panel.
            triangle33_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Another button, such as the middle one, reaches
        ' the snap logic with _mouseDown untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags keep their values between calls, so each release starts with all of
        ' them at 0. The 1, 2 and 3 sets belong to the right, left and above attachment attempts.
        ' In each set the g flag records the first contact and the other two flags record extra
        ' neighbours found afterwards.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed digits for this tile's own edges. In the exercises below, chiffre1g is paired with
        ' a neighbour's d digit, chiffre1d with a neighbour's g digit, and chiffre1b with a
        ' neighbour's h digit.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 6

        ' First attempt: place the tile to the right of a placed tile. Each name from triangle1_2
        ' to triangle61_6 with an even suffix is built and compared with every control in Panel1.
        ' That makes 183 names, each checked against the whole control list.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is how a snapped tile marks itself
                        ' below. Its Top must also lie above socle1.Top minus one tile height;
                        ' with socle1.Top at 500 and a height of 53, only Top values under 447
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' "triangle12_4" gives "coul12_4d"; the length argument of 12 only
                            ' caps the copy.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is read just after
                            ' it, so the assignment, the call and the test must stay in this
                            ' order.
                            couleur_triangle()
                            ' Snap window: the vertical gap, and the gap to the spot 30 pixels
                            ' right of the candidate, must each be within 10 pixels either way.
                            ' For example, tile Left 145 and candidate Left 110 give 145 - 140 =
                            ' 5, so the tile snaps to Left 140.
                            If triangle33_3.Top - ctrl.Top <= 10 And triangle33_3.Top - ctrl.Top >= -10 And triangle33_3.Left - (ctrl.Left + 30) <= 10 And triangle33_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d edge must have colour 2, or colour 4, which
                                ' every colour test in this handler accepts.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same key is built into chiffre for chiffrage, and the
                                    ' digit is read from chiffred right after the call, before
                                    ' another call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is aligned exactly to the candidate's row and 30
                                    ' pixels to its right, then disabled so that later scans treat
                                    ' it as a placed tile.
                                    triangle33_3.Top = ctrl.Top
                                    triangle33_3.Left = ctrl.Left + 30
                                    triangle33_3.Enabled = False
                                    ' The scan keeps going after a match, so a later candidate
                                    ' inside the window would move the tile again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A touching edge of the wrong colour sends the tile back to
                                    ' triangle33_2's position and ends the handler without trying
                                    ' the other sides.
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Right-hand neighbour for the right-attach case: the test uses exact equality (Left + 30,
        ' same Top), because the tile now sits on the candidate's grid position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The touching edge of this neighbour is its g edge, so colour 1
                                ' or 4 is required.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle33_3.Left + 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the neighbour's digit for the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing the snap also re-enables the tile, since the
                                        ' first pass disabled it.
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        triangle33_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Bottom neighbour for the right-attach case: a placed tile exactly 53 pixels lower, at
        ' the same Left, touches this tile's bottom. Its h edge must have colour 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle33_3.Top + 53 = ctrl3.Top And triangle33_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third exercise row; every attach
                                        ' case writes to this same field.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        triangle33_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on odd-suffix names (triangle1_1 to triangle61_5). If a placed one sits
        ' exactly where this tile now is, the tile returns to triangle33_2 and the handler ends.
        ' The check runs even when nothing snapped, and a hit then also stops the left and above
        ' attempts.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test keeps the tile from matching itself, since its own
                            ' name also has an odd suffix and it may be disabled at this point.
                            If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                triangle33_3.Enabled = True
                                triangle33_3.Top = triangle33_2.Top
                                triangle33_3.Left = triangle33_2.Left
                                triangle33_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Right-attach succeeded. A fresh calculseul window gets row 1 for the first contact, row
        ' 2 for the right neighbour and row 3 for the bottom neighbour.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()

            ' Starting Timer2 and setting valide.Text to "1" happen together each time an exercise
            ' window opens.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, each with its own sign text. Any other value leaves row 1's operands and
            ' sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger digit goes first; for example, 4 and 9 put 9 in
                ' chiffre1 and 4 in chiffre2. Equal digits take the Else branch, which gives the
                ' same pair either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd before the draw. Int(2 * Rnd + 1) is 1 or 2, because 2 *
                ' Rnd lies in [0, 2); Rnd 0.7 gives Int(2.4) = 2, which puts this tile's digit
                ' first.
                Randomize()
                mul = Int(2 * Rnd + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the digits the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the right neighbour matched. It pairs that neighbour's g
            ' digit with this tile's d digit, using the same per-operation ordering rules as row
            ' 1.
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
                    mul = Int(2 * Rnd + 1)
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

            ' Row 3 pairs the bottom neighbour's h digit with this tile's bottom digit chiffre1b.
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
                    mul = Int(2 * Rnd + 1)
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


            ' A row with no neighbour shows "/" in both operand boxes and its result box, and that
            ' result box is disabled, so only matched rows take an answer.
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

            ' With only row 1 present there is nothing to add up, so the total box is blanked and
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each present row are prefixed with
            ' nombrechiffre and " x"; labels of absent rows keep their default text.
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


        ' Second attempt, reached only when the right-attach found no candidate: place the tile 30
        ' pixels before a placed tile's Left, reading that tile's g edge with colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, now around the candidate's Left - 30; for
                                ' example, candidate Left 200 and tile Left 176 give 176 - 170 =
                                ' 6, so the tile snaps to Left 170.
                                If triangle33_3.Top - ctrl.Top <= 10 And triangle33_3.Top - ctrl.Top >= -10 And triangle33_3.Left - (ctrl.Left - 30) <= 10 And triangle33_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_3.Top = ctrl.Top
                                        triangle33_3.Left = ctrl.Left - 30
                                        triangle33_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-attach path.
                                        gauche = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Extra neighbour on the far side: a placed tile exactly 30 pixels further left must
            ' show colour 2 or 4 on its d edge, and its digit becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_3.Left - 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Bottom neighbour check, the same as in the right-attach case, storing into chiffre4h
            ' and setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle33_3.Top + 53 = ctrl3.Top And triangle33_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs again for the left-attach placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                    triangle33_3.Enabled = True
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    triangle33_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise window for the left-attach case. Row 1 pairs the right-hand tile's g digit
            ' with this tile's d digit; row 2 pairs the left neighbour's d digit with this tile's
            ' g digit.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division put the larger digit first; for example, chiffre2g
                    ' 3 and chiffre1d 9 give 9 before 3.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Multiplication shuffles operand order with a fresh 1-or-2 draw, as in the
                    ' right-attach window.
                    Randomize()
                    mul = Int(2 * Rnd + 1)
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


                ' Row 2 appears only when the left neighbour matched.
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
                        mul = Int(2 * Rnd + 1)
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
                        mul = Int(2 * Rnd + 1)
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

                ' Absent rows are blanked and locked the same way as in the first window.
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

                ' Row prefixes follow the same rule as in the first window, using the trd2 and
                ' trh2 flags.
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

        ' Third attempt, reached only when neither side attachment happened: place the tile 53
        ' pixels above a placed tile with the same Left, reading that tile's h edge with colour 3
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test adds 53 to the vertical gap, so it holds when the
                                ' tile's Top is within 10 of the candidate's Top - 53; candidate
                                ' Top 300 and tile Top 250 give 250 - 300 + 53 = 3, so the tile
                                ' snaps to Top 247.
                                If triangle33_3.Top - ctrl.Top + 53 <= 10 And triangle33_3.Top - ctrl.Top + 53 >= -10 And triangle33_3.Left - ctrl.Left <= 10 And triangle33_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle33_3.Top = ctrl.Top - 53
                                        triangle33_3.Left = ctrl.Left
                                        triangle33_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong colour on the lower tile's edge returns the tile
                                        ' to triangle33_2's position and ends the handler.
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Side neighbours for the above-attach case. First comes a placed tile exactly 30
            ' pixels to the left at the same Top, whose d edge must be 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_3.Left - 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Then a placed tile exactly 30 pixels to the right, whose g edge must be 1 or 4; a
            ' match stores chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle33_3.Left + 30 = ctrl3.Left And triangle33_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs once more, for the above-attach placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                    triangle33_3.Enabled = True
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    triangle33_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise window for the above-attach case. Row 1 pairs the lower tile's h digit with
            ' this tile's bottom digit chiffre1b; row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger digit goes first for subtraction and division; for example,
                    ' chiffre2h 7 and chiffre1b 2 give 7 before 2.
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
                    mul = Int(2 * Rnd + 1)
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
                        mul = Int(2 * Rnd + 1)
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
                        mul = Int(2 * Rnd + 1)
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

                ' Any row without a neighbour is blanked and locked, as in the other windows.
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


                ' Prefix labels follow trd3 and trh3 for rows 2 and 3.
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

        ' Any of the three attachments counts as one more placed tile, and the new count is shown
        ' in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attachment at all: the tile goes back to triangle33_2's position. Enabled is not
        ' touched here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_3.Top = triangle33_2.Top
            triangle33_3.Left = triangle33_2.Left
        End If

    End Sub
End Class
