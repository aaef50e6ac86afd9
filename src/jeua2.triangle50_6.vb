' Handles the mouse release on the triangle piece triangle50_6 in Panel1. A right click swaps it
' for triangle50_1; any other release tries to snap it onto an already placed piece, in up to
' three attempts that run in order, each only if the earlier ones found no anchor. Once anchored,
' the piece checks its other edges for further placed neighbours. It refuses the drop if a
' touching edge's colour code is not accepted or if it would sit exactly on a placed even-suffix
' triangle; otherwise it opens a calculseul form with one operation per touching edge. All state
' is shared through fields outside the method: couleur_triangle and chiffrage are fed through
' couleur1 and chiffre and read back through couleur and chiffred, chiffreg or chiffreb, while
' operation, chiffremultiple and nombrechiffre set the signs and labels. A refused or unanchored
' drop returns the piece to triangle50_1's location, and a drop that is not refused and has an
' anchor raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The right-button branch leaves at once; otherwise the flags are cleared and the first
    ''' attempt runs, and the second and third attempts run only while no earlier attempt has set
    ''' its anchor flag. Every refusal leaves through Exit Sub, so the form and the counter at the
    ''' end are reached only by a drop that was not refused.
    ''' </summary>
    Private Sub triangle50_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_6.MouseUpEvent

        ' Button 2 is the right button. It hides this piece and shows triangle50_1 in front; the
        ' rest of the handler does not run.
        If e.button = 2 Then
            triangle50_6.Visible = False
            triangle50_1.Visible = True
            ' BringToFront raises triangle50_1 to the top of Panel1's z-order, so overlapping
            ' pieces do not cover it.
            triangle50_1.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; any other button except the right one still runs
        ' the whole placement logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags live outside the method, so they are cleared on every release;
        ' otherwise a flag left at 1 by an earlier drop would open a form or bump the counter for
        ' this one. Flags ending in 1, 2 and 3 belong to the first, second and third attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed values for this piece. When the form is filled, chiffre1g pairs with the
        ' anchor in the first attempt, chiffre1d in the second and chiffre1h in the third; the
        ' others pair with side or upper neighbours.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 6

        ' The first attempt looks for a placed piece whose slot 30 px to its right is near the
        ' dropped piece. The name loop builds 183 names (61 numbers times suffixes 1, 3 and 5) and
        ' compares each with every control in Panel1, so only odd-suffix triangles can be anchors.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already in place. The drop is
                        ' considered only while the piece's Top is more than one triangle height
                        ' above socle1. For example, with socle1.Top 400 and triangle1_1.Height
                        ' 50, Top must be under 350.
                        If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call with couleur1 set, so the code
                            ' relies on couleur_triangle leaving that key's colour code in
                            ' couleur. The call runs for every placed candidate, before the
                            ' distance test.
                            couleur_triangle()

                            ' The snap window is 10 px each way around the point 30 px right of
                            ' the candidate. For a candidate at Top 100, Left 200 the target is
                            ' (100, 230): a drop at Top 106, Left 222 passes (differences 6 and
                            ' -8), while Left 244 fails (difference 14).
                            If triangle50_6.Top - ctrl.Top <= 10 And triangle50_6.Top - ctrl.Top >= -10 _
                                And triangle50_6.Left - (ctrl.Left + 30) <= 10 And triangle50_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this edge every code from 1 to 4 is accepted. A candidate
                                ' inside the window with any other code refuses the whole drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set, and its result is read
                                    ' from chiffred, the field matching the key's "d" suffix.
                                    chiffrage()
                                    chiffre2d = chiffred


                                    ' Snapping puts the piece exactly on the slot. The neighbour
                                    ' and overlap tests that follow need this, because they
                                    ' compare positions with = rather than a window.
                                    triangle50_6.Top = ctrl.Top
                                    triangle50_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The scan does not stop
                                    ' at this match and keeps walking the remaining names.
                                    triangle50_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near candidate with an unaccepted code sends the piece
                                    ' back to triangle50_1's location and abandons the release, so
                                    ' no form opens and the counter stays as it was.
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    Exit Sub

                                End If
                            End If



                        End If
                    End If


                Next
            Next

        Next


        ' With an anchor found, this looks for a placed odd-suffix piece exactly 30 px right of
        ' the snapped piece, reading its "g" colour key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality holds only on the same 30 px spacing as the
                                ' anchor. For example, snapped at Left 230, the neighbour must be
                                ' at Left 260 with the same Top.
                                If triangle50_6.Left + 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then

                                    'rouge ou vert
                                    If couleur = 1 Or couleur = 4 Then
                                        ' The neighbour's value comes back through chiffreg,
                                        ' matching the "g" key, and trd1 = 1 switches on the
                                        ' second line of the form.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        ' Re-enabling undoes the disabling done when the piece
                                        ' snapped, so a refused drop does not leave it marked as
                                        ' placed.
                                        triangle50_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' triangle haut droit

        If trg1 = 1 Then
            ' This looks for a placed odd-suffix piece directly above: its Top must be exactly 53
            ' px less and its Left the same. For example, snapped at Top 153, the piece above must
            ' sit at Top 100.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle50_6.Top - 53 = ctrl3.Top And triangle50_6.Left = ctrl3.Left Then


                                    'bleu ou vert
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The value is read from chiffreb for the "b" key, and
                                        ' trh1 = 1 switches on the third line of the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        triangle50_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
        End If

        'RECHERHCE DES RED

        For h = 1 To 61
            ' Overlap test: a placed even-suffix piece (2, 4 or 6) at exactly this piece's Top and
            ' Left makes the drop invalid. The test runs even when no anchor was found.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name check skips this piece itself. It has an even suffix and is
                            ' disabled once snapped, so without the check every snapped drop would
                            ' be refused.
                            If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.Name <> "triangle50_6" Then

                                triangle50_6.Enabled = True
                                triangle50_6.Top = triangle50_1.Top
                                triangle50_6.Left = triangle50_1.Left
                                triangle50_6.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then

            ' A new calculseul form is created and shown for every accepted drop; its labels are
            ' filled after Show.
            Dim calcul As New calculseul
            calcul.Show()

            ' AFFICHAGE DES CHIFFRES ET SIGNE OPERATION

            If operation = 1 Then
                ' Addition shows the anchor's value first and this piece's value second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put whichever value compares greater with > first, so 7
                ' and 2 display as 7 - 2 in either order. Equal values take the Else branch.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. Rnd 0.3 gives 1.6, hence 1 (anchor first); Rnd 0.7
                ' gives 2.4, hence 2 (this piece first).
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

            ' The second line of the form is for the neighbour on the right: chiffre3g against
            ' chiffre1d, with the same ordering rules per operation.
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

            ' The third line is for the piece above: chiffre4b against chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' An edge with no neighbour shows "/" in both operands and in its result box, and that
            ' box is disabled.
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
            ' The total box is blanked only when both extra lines are absent, that is, when the
            ' form shows a single operation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed by "
            ' x", so 3 gives "3 x". Labels of absent lines are left untouched.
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

        ' The second attempt runs only when the first found no anchor. The piece is tested against
        ' the slot 30 px left of a placed odd-suffix piece, using that piece's "g" key.
        If trg1 = 0 Then

            ' triangle haut droit
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This is the same 10 px window, now around ctrl.Left - 30: a
                                ' candidate at Left 200 gives a target Left of 170.
                                If triangle50_6.Top - ctrl.Top <= 10 And triangle50_6.Top - ctrl.Top >= -10 _
                                    And triangle50_6.Left - (ctrl.Left - 30) <= 10 And triangle50_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' On this edge only codes 1 and 4 are accepted, narrower than
                                    ' the 1 to 4 of the first attempt.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg


                                        triangle50_6.Top = ctrl.Top
                                        triangle50_6.Left = ctrl.Left - 30
                                        triangle50_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If


                    Next
                Next

            Next


            ' This looks for a neighbour to the left: exactly 30 px less Left at the same Top,
            ' read with its "d" key and accepting codes 1 to 4. The value is kept in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle50_6.Left - 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' This checks the piece above, as in the first attempt: 53 px up, same Left, codes 3
            ' or 4 only.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle50_6.Top - 53 = ctrl3.Top And triangle50_6.Left = ctrl3.Left Then

                                        'bleu ou vert
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'RECHEECHE DES RED

            For h = 1 To 61
                ' This is the same overlap test as after the first attempt, and for the same
                ' reason it skips this piece by name.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.Name <> "triangle50_6" Then


                                    triangle50_6.Enabled = True
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    triangle50_6.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                ' This form pairs the anchor's chiffre2g with chiffre1d, the left neighbour's
                ' chiffre3d with chiffre1g, and the upper piece's chiffre4b with chiffre1h.
                Dim calcul0 As New calculseul
                calcul0.Show()

                ' AFFICHAGE DES CHIFFRES ET SIGNE OPERATION

                If operation = 1 Then
                    calcul0.chiffre1.Text = chiffre2g
                    calcul0.chiffre2.Text = chiffre1d
                    calcul0.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g
                    End If
                    calcul0.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This is the same coin flip: 1 keeps the anchor's value first, 2 swaps the
                    ' operands.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g
                    End If

                    calcul0.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g
                    End If
                    calcul0.signe1.Text = ":"
                End If


                ' trd2 decides whether the left-neighbour line is filled here or blanked further
                ' down.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul0.chiffre3.Text = chiffre3d
                        calcul0.chiffre4.Text = chiffre1g
                        calcul0.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If

                        calcul0.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul0.chiffre5.Text = chiffre4b
                        calcul0.chiffre6.Text = chiffre1h
                        calcul0.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul0.chiffre5.Text = chiffre4b
                            calcul0.chiffre6.Text = chiffre1h
                        Else
                            calcul0.chiffre5.Text = chiffre1h
                            calcul0.chiffre6.Text = chiffre4b
                        End If
                        calcul0.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul0.chiffre5.Text = chiffre4b
                            calcul0.chiffre6.Text = chiffre1h
                        Else
                            calcul0.chiffre5.Text = chiffre1h
                            calcul0.chiffre6.Text = chiffre4b
                        End If

                        calcul0.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul0.chiffre5.Text = chiffre4b
                            calcul0.chiffre6.Text = chiffre1h
                        Else
                            calcul0.chiffre5.Text = chiffre1h
                            calcul0.chiffre6.Text = chiffre4b
                        End If
                        calcul0.signe3.Text = ":"
                    End If
                End If

                ' Blanking mirrors the first form, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul0.chiffre3.Text = "/"
                    calcul0.chiffre4.Text = "/"
                    calcul0.resultat2.Text = "/"
                    calcul0.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul0.chiffre5.Text = "/"
                    calcul0.chiffre6.Text = "/"
                    calcul0.resultat3.Text = "/"
                    calcul0.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul0.total.Text = "/"
                    calcul0.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as the first form, limited to the lines
                ' this attempt filled.
                If chiffremultiple = 1 Then
                    calcul0.m1.Text = nombrechiffre & " x"
                    calcul0.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        calcul0.m3.Text = nombrechiffre & " x"
                        calcul0.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calcul0.m5.Text = nombrechiffre & " x"
                        calcul0.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' The third attempt runs only when neither side anchor was found. The piece is tested
        ' against the slot 53 px below a placed odd-suffix piece, read with its "b" key.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is 10 px around (ctrl.Top + 53, ctrl.Left). A
                                ' candidate at Top 100, Left 200 accepts drops with Top 143 to 163
                                ' and Left 190 to 210.
                                If triangle50_6.Top - ctrl.Top - 53 <= 10 And triangle50_6.Top - ctrl.Top - 53 >= -10 _
                                    And triangle50_6.Left - ctrl.Left <= 10 And triangle50_6.Left - ctrl.Left >= -10 Then

                                    ' Only codes 3 and 4 are accepted from the piece above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb


                                        ' This snaps the piece exactly below the anchor, so the
                                        ' side checks that follow can compare with =.
                                        triangle50_6.Top = ctrl.Top + 53
                                        triangle50_6.Left = ctrl.Left
                                        triangle50_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If


                    Next
                Next

            Next


            ' This looks for a neighbour 30 px to the left, accepting any code from 1 to 4. The
            ' value is kept in chiffre3d and flagged by trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle50_6.Left - 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' This looks for a neighbour 30 px to the right, codes 1 or 4 only, kept in chiffre4g
            ' and flagged by trh3. No upward check follows, since the anchor itself is above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle50_6.Left + 30 = ctrl3.Left And triangle50_6.Top = ctrl3.Top Then

                                        'rouge ou vert
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '       RECHERCHE DES RED

            For h = 1 To 61
                ' The overlap test runs again, after both side checks, and still skips this piece
                ' by name.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.Name <> "triangle50_6" Then

                                    triangle50_6.Enabled = True
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    triangle50_6.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                ' Here the first line pairs the upper anchor's chiffre2b with chiffre1h, the
                ' second the left neighbour's chiffre3d with chiffre1g, and the third the right
                ' neighbour's chiffre4g with chiffre1d. The line order therefore differs from the
                ' other two attempts.
                Dim calcul2 As New calculseul
                calcul2.Show()

                ' AFFICHAGE DES CHIFFRES ET SIGNE OPERATION

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2b
                    calcul2.chiffre2.Text = chiffre1h
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If

                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' trd3 switches on the left-neighbour line, with the same ordering rules per
                ' operation as the other forms.
                If trd3 = 1 Then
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

                ' trh3 switches on the right-neighbour line.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4g
                        calcul2.chiffre6.Text = chiffre1d
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If

                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Missing side neighbours are blanked with "/", as in the other forms.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Multiplier labels are added only to the lines this attempt filled.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' With no anchor at all, the piece goes back to triangle50_1's location. This path never
        ' disabled it, so Enabled is left alone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_6.Top = triangle50_1.Top
            triangle50_6.Left = triangle50_1.Left
        End If

        ' This is reached only by a release that was not refused, so compteurtriangle counts
        ' accepted placements and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
