' Handles the mouse release on the piece triangle39_3 in Panel1: a right click swaps it for
' triangle39_4, and any other button tries to snap it beside a disabled piece. Three placements
' are tried in order: 30 to the right of a piece, 30 to its left, then 53 above it. Each later
' placement runs only when the earlier ones snapped nothing. After a snap, the code checks further
' sides for matching neighbours and rejects a slot already held by an odd-suffix piece. It then
' opens a new calculseul window with one to three operations built from the gathered values.
' Form-level state shared with other code includes the tr* flags, the chiffre* values,
' couleur1/couleur and chiffre used around couleur_triangle and chiffrage, operation,
' chiffremultiple, nombrechiffre and compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle39_3. Only button 2 exits early, so button
    ''' 1 and any other code both go on to the placement attempt.
    ''' </summary>
    Private Sub triangle39_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_3.MouseUpEvent
        ' Right button: the piece is hidden and triangle39_4 is shown on top of the z-order. The
        ' handler then ends, so no snapping, window or counting happens for this click.
        If e.button = 2 Then
            triangle39_3.Visible = False
            triangle39_4.Visible = True
            triangle39_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag; the placement code below still runs for every
        ' button except 2.
        If e.button = 1 Then _mouseDown = False


        'ligne du bas
        trg1 = 0
        ' Every drop starts with all nine flags at 0. The trg flags record which of the three
        ' placements snapped. The trd and trh flags record whether a second and a third neighbour
        ' were found for that placement and decide which rows the window fills.
        trd1 = 0
        trh1 = 0
        'ligne du milieu
        trg2 = 0
        trd2 = 0
        trh2 = 0
        'ligne du haut
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values of this piece's own sides, and every row pairs a neighbour's
        ' value with one of them. The side used is the one facing the neighbour: chiffre1g when
        ' the neighbour lies to the left, chiffre1d when it lies to the right, chiffre1b when it
        ' lies below.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1b = 9

        'triangles
        'gauche
        For a = 1 To 61
            ' Scans the names triangle1_2 through triangle61_6 with even suffixes only (2, 4, 6),
            ' 183 names in all. For each name every control in Panel1 is compared, so the work
            ' grows with both the name count and the control count.
            For b = 2 To 6 Step 2
                ' Example: a = 12 and b = 4 build "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls are candidates, and only those whose Top is above
                        ' socle1.Top minus the height of triangle1_1. A successful snap disables
                        ' triangle39_3 itself, so a piece placed here becomes a candidate for
                        ' later drops of other pieces.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the whole suffix, since a length of 12 exceeds any suffix here.
                            ' Example: "triangle12_4" gives "coul12_4d", naming the d side of that
                            ' piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first and the colour test has to follow.
                            couleur_triangle()
                            ' Drop tolerance: the piece must be within 10 in each direction of the
                            ' spot 30 right of ctrl at the same Top. Example: ctrl at Left 100,
                            ' Top 200 and the piece at Left 135, Top 195 give 135 - 130 = 5 and
                            ' 195 - 200 = -5, both in range, so it matches.
                            If triangle39_3.Top - ctrl.Top <= 10 And triangle39_3.Top - ctrl.Top >= -10 And triangle39_3.Left - (ctrl.Left + 30) <= 10 And triangle39_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d side of the piece on the left accepts only colour codes 2
                                ' or 4. Any other code sends this piece back and ends the handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same side that passed the colour test.
                                    ' chiffred, read right after chiffrage, is kept as chiffre2d,
                                    ' the first operand of row one.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snap to the exact offset position and disable the piece. The
                                    ' side checks below use exact equality, so they only work from
                                    ' this snapped position.
                                    triangle39_3.Top = ctrl.Top
                                    triangle39_3.Left = ctrl.Left + 30
                                    triangle39_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle39_2's
                                    ' position and ends the handler. No window opens and the
                                    ' counter is unchanged.
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The further side checks run only after this placement snapped, because they compare
        ' against the snapped coordinates.
        If trg1 = 1 Then
            'droit
            For c = 1 To 61
                ' The same even-suffix scan now looks for a disabled piece exactly 30 to the right
                ' at the same Top, with no tolerance.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The piece on the right shows its g side, which must carry colour
                                ' code 1 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact match only: this piece's Left plus 30 must equal
                                ' ctrl2.Left, and both Tops must be equal.
                                If triangle39_3.Left + 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' chiffreg read here becomes chiffre3g, the first operand
                                        ' of row two, which is paired with chiffre1d.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A wrong colour on this neighbour undoes the whole drop.
                                        ' The piece moves back, is re-enabled so it can be dragged
                                        ' again, and nothing is shown.
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        triangle39_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If


        If trg1 = 1 Then
            'haut
            For f = 1 To 61
                ' The next check needs a disabled piece at the same Left and exactly 53 further
                ' down (a larger Top).
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: the piece snapped at Top 200 and Left 130 matches only
                                ' a control at Top 253 and Left 130.
                                If triangle39_3.Top + 53 = ctrl3.Top And triangle39_3.Left = ctrl3.Left Then

                                    ' That piece's h side must show 3 or 4. A match supplies
                                    ' chiffre4h for row three and sets trh1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' As with the side check, a wrong colour reverses the drop
                                        ' and leaves the piece enabled at triangle39_2's position.
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        triangle39_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        'triangle suppl.
        For h = 1 To 61
            ' Odd suffixes 1, 3 and 5 are scanned here. A disabled one sitting exactly at this
            ' piece's Left and Top means the slot is already taken.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle39_3 has an odd suffix and is disabled after a snap, so its
                            ' own name is excluded; without this it would always find itself.
                            If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                ' Taken slot: the piece is re-enabled and returned to
                                ' triangle39_2's position, ending the handler before any window or
                                ' counting.
                                triangle39_3.Enabled = True
                                triangle39_3.Top = triangle39_2.Top
                                triangle39_3.Left = triangle39_2.Left
                                triangle39_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        'calcul
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful snap, then its
            ' fields are filled. Row one always gets an operation; rows two and three only when
            ' trd1 and trh1 are set.
            Dim calcul_seul As calculseul
            calcul_seul = New calculseul()
            calcul_seul.Show()

            ' operation picks the sign written: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". Any other value leaves the row's operands and sign untouched. Example:
            ' operation 1 with chiffre2d = 5 and chiffre1g = 3 shows 5 + 3.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the larger value is written first, and on a tie the Else branch puts
                ' chiffre1g first. Example: chiffre2d = 2 and chiffre1g = 3 show 3 - 2.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' For "x" the order is random. Rnd lies in [0, 1), so Int(2 * Rnd() + 1) is 1 or
                ' 2. Example: Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' For ":" the same larger-first ordering as "-" is used. Example: 8 and 2 show 8 :
                ' 2.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"
            End If

            ' Row two pairs chiffre3g from the piece on the right with chiffre1d, under the same
            ' four operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = ":"
                End If
            End If

            ' Row three pairs chiffre4h from the piece below with chiffre1b, with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4h
                    calcul_seul.chiffre6.Text = chiffre1b
                    calcul_seul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = ":"
                End If

            End If

            ' A row with no neighbour gets "/" in both operands and in its answer box, and the box
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If


            ' When neither extra row exists, only row one is asked, so the total box is also set
            ' to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If

            ' With chiffremultiple set to 1, each operand of every active row gets the label
            ' nombrechiffre followed by " x". Example: nombrechiffre 3 gives "3 x". Rows two and
            ' three are labelled only when their flags are set.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " x"
                calcul_seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = nombrechiffre & " x"
                    calcul_seul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul_seul.m5.Text = nombrechiffre & " x"
                    calcul_seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second placement, tried only when the first one snapped nothing. The piece goes 30 to
        ' the left of a disabled even-suffix piece, whose g side must show 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is the same ±10, now around ctrl.Left - 30.
                                ' Example: ctrl at Left 100 and the piece at Left 62 give 62 - 70
                                ' = -8, in range, so the piece snaps to Left 70.
                                If triangle39_3.Top - ctrl.Top <= 10 And triangle39_3.Top - ctrl.Top >= -10 And triangle39_3.Left - (ctrl.Left - 30) <= 10 And triangle39_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' Snap exactly and disable. gauche is set to 1 only by
                                        ' this placement.
                                        triangle39_3.Top = ctrl.Top
                                        triangle39_3.Left = ctrl.Left - 30
                                        triangle39_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                'droit
                For c = 1 To 61
                    ' This side check wants a disabled piece exactly 30 to the left of the snapped
                    ' piece at the same Top, with its d side showing 2 or 4.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle39_3.Left - 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d becomes the first operand of row two,
                                            ' paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            If trg2 = 1 Then
                'haut
                For f = 1 To 61
                    ' This check is the same as in the first placement: same Left, exactly 53
                    ' further down, h side 3 or 4, feeding chiffre4h and trh2.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle39_3.Top + 53 = ctrl3.Top And triangle39_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            'triangle suppl.
            For h = 1 To 61
                ' The occupied-slot check is repeated here after the side checks and before the
                ' window is built, so a taken slot produces no window and no count.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                    triangle39_3.Enabled = True
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    triangle39_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            'calcul
            If trg2 = 1 Then
                ' Window for this placement: row one pairs chiffre2g from the piece on the right
                ' with chiffre1d.
                Dim calcul_seul As calculseul
                calcul_seul = New calculseul()
                calcul_seul.Show()


                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2g
                    calcul_seul.chiffre2.Text = chiffre1d
                    calcul_seul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first for "-". Example: chiffre2g = 7 and chiffre1d = 6 show 7 - 6;
                    ' with 6 and 7 the order flips.
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random operand order for "x", as in the first placement: 1 puts chiffre2g
                    ' first, 2 puts chiffre1d first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' Larger-first for ":", the same ordering as for "-".
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = ":"
                End If

                ' Row two is built from chiffre3d and chiffre1g when trd2 is set.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If


                ' Row three is built from chiffre4h and chiffre1b when trh2 is set.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                        calcul_seul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If

                End If

                ' Rows without a neighbour are blanked with "/" and disabled, exactly as in the
                ' first placement.
                If trd2 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If

                ' The multiplier labels follow the same rules, gated by chiffremultiple and by the
                ' row flags of this placement.
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third placement, tried only when neither side placement snapped. The piece goes 53 above
        ' a disabled even-suffix piece, at Top = ctrl.Top - 53 with the same Left, and that
        ' piece's h side must show 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 is the distance from the target Top,
                                ' ctrl.Top - 53. Example: ctrl at Top 300 and the piece at Top 250
                                ' give 250 - 300 + 53 = 3, in range, so the piece snaps to Top
                                ' 247.
                                If triangle39_3.Top - ctrl.Top + 53 <= 10 And triangle39_3.Top - ctrl.Top + 53 >= -10 And triangle39_3.Left - ctrl.Left <= 10 And triangle39_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the first operand of row one and is paired
                                        ' with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle39_3.Top = ctrl.Top - 53
                                        triangle39_3.Left = ctrl.Left
                                        triangle39_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                'droit
                For c = 1 To 61
                    ' This side check wants a disabled piece exactly 30 to the left at the same
                    ' Top, with its d side showing 2 or 4. A match writes chiffre3d and sets trd3.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle39_3.Left - 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            If trg3 = 1 Then
                'gauche
                For f = 1 To 61
                    ' This one wants a piece exactly 30 to the right at the same Top, with code 1
                    ' or 4. A match writes chiffre3g and also sets trd3.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle39_3.Left + 30 = ctrl3.Left And triangle39_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            'triangle suppl.
            For h = 1 To 61
                ' The occupied-slot check is repeated for this placement, ahead of the window.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                    triangle39_3.Enabled = True
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    triangle39_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'calcul
            If trg3 = 1 Then
                ' Window for the placement above: row one pairs chiffre2h with chiffre1b under the
                ' same operation rules.
                Dim calcul_seul As calculseul
                calcul_seul = New calculseul()
                calcul_seul.Show()

                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2h
                    calcul_seul.chiffre2.Text = chiffre1b
                    calcul_seul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first for "-". Example: chiffre2h = 4 and chiffre1b = 9 show 9 - 4.
                    If chiffre2h > chiffre1b Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = ":"
                End If

                ' Row two here is built from chiffre3d and chiffre1g when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If

                ' Row three is built from chiffre4h and chiffre1b when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                        calcul_seul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If

                End If

                ' Rows without a neighbour are blanked and disabled as before; with both blank,
                ' the total box is disabled too.
                If trd3 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If

                ' The multiplier labels again depend on chiffremultiple and on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Each drop that snapped in any placement adds exactly one to the running count, whatever
        ' the number of rows, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no placement snapped, the piece is put back at triangle39_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then triangle39_3.Top = triangle39_2.Top : triangle39_3.Left = triangle39_2.Left

    End Sub
End Class
