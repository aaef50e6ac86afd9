' Handles the release of the draggable piece triangle43_4 on Panel1. It tries to attach the piece
' to an already placed triangle in one of three modes, in order of preference: 30 pixels to its
' right, 30 pixels to its left, or 53 pixels below it. Each match is found by control names of the
' form triangleN_M, checked through the couleur value that couleur_triangle gives for a "coul"
' name, and its number is read through chiffrage. Placed pieces are marked by Enabled = False, and
' the trg, trd and trh flags carry each mode's result down to a calculseul form that is filled
' with up to three number pairs and operator signs chosen by operation. A couleur mismatch or an
' overlap sends the piece back to triangle43_1's position and ends the handler; an accepted drop
' raises compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'déplacer le triangle 2.3 d
    Private Sub triangle43_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_4.MouseUpEvent
        ' One calculseul form per attachment mode: calc for the right-of mode, calc2 for the
        ' left-of mode and calc3 for the below mode. At most one is built per release, because
        ' each later mode runs only when the earlier ones set no flag.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' A right click swaps in triangle43_5 in place of this control. The drop logic below does
        ' not run after a right release; after a left one it always moves triangle43_4.
        If e.button = 2 Then
            ' Hiding this control and bringing triangle43_5 to the front makes triangle43_5 the
            ' piece under the cursor in place of this one.
            triangle43_4.Visible = False
            triangle43_5.Visible = True
            triangle43_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button value except 2 still runs the
        ' drop logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at 0 on every release. trg1, trg2 and trg3 record which mode
        ' attached the piece, and the trd and trh flags of that mode record whether a second and a
        ' third neighbour were found. Later blocks and the counter test these flags, so values
        ' from an earlier drop must not carry over.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers of this piece that are paired with the neighbours' numbers
        ' on the form. chiffre1g is paired with a neighbour's d value, chiffre1d with a g value,
        ' and chiffre1h with a b value, in every mode.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1h = 3
        '4
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' Controls are matched by Name, so a generated name with no control on the panel
                ' yields no match and costs only the pass.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed piece. The Top test
                        ' allows snapping only while the released piece sits higher than
                        ' socle1.Top minus one triangle1_1 height. For example, with socle1.Top =
                        ' 500 and a height of 50, Top must be below 450; otherwise this mode finds
                        ' nothing.
                        If ctrl.Enabled = False And triangle43_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the numeric suffix, so triangle12_3 gives coul12_3d. The d suffix is
                            ' used here because this mode puts the piece 30 pixels to the right of
                            ' the found one.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is tested right after this call, so couleur1 must already
                            ' hold the name when couleur_triangle runs.
                            couleur_triangle()
                            ' The tolerance window is 10 pixels each way, centred 30 pixels right
                            ' of the placed piece. Example: a piece placed at Left 100, Top 200
                            ' and a release at Left 135, Top 195 give offsets 5 and -5. That is a
                            ' match, and the piece moves to exactly Left 130, Top 200.
                            If (triangle43_4.Top - ctrl.Top <= 10) And (triangle43_4.Top - ctrl.Top >= -10) And (triangle43_4.Left - (ctrl.Left + 30) <= 10) And (triangle43_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 2 or 4 is accepted in the right-of mode. Any other
                                ' value rejects the drop at once, even if a later control in the
                                ' scan would have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffred is read right after chiffrage runs on this name. It
                                    ' is copied into chiffre2d, which keeps it for the form built
                                    ' further down.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes exact coordinates. The neighbour scans and
                                    ' the overlap guard below compare by exact equality and depend
                                    ' on this.
                                    triangle43_4.Top = ctrl.Top
                                    triangle43_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle43_4 as placed by the same Enabled
                                    ' test used in the scans. The scan does not stop on a match,
                                    ' so a second control in range in the same pass can still
                                    ' overwrite chiffre2d and the position.
                                    triangle43_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to triangle43_1's position
                                    ' and the handler ends, so no flag, form or counter changes.
                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'calcul
        If trg1 = 1 Then
            ' This finds the second neighbour in the right-of mode: a placed piece exactly 30
            ' pixels further right at the same Top, read with suffix g. No tolerance is needed
            ' because the snap already aligned the coordinates.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle43_4.Left + 30 = ctrl2.Left) And triangle43_4.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 passes for this neighbour. Any other
                                    ' value undoes the whole drop, including the snap already
                                    ' made.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g and trd1 feed the second row of the form:
                                        ' chiffre3, chiffre4 and signe2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        ' The piece is re-enabled because the snap above had
                                        ' disabled it. Without this it would sit at its start
                                        ' position still marked as placed.
                                        triangle43_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This finds the third neighbour: a placed piece whose Top is exactly 53 smaller at the
        ' same Left, so it sits directly above on screen. It is read with suffix b, and its value
        ' goes to chiffre4b and the third form row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If (triangle43_4.Top - 53 = ctrl3.Top) And triangle43_4.Left = ctrl3.Left Then
                                    ' Only couleur 1 or 4 passes for the piece above; other values
                                    ' undo the drop as in the previous scan.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        triangle43_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' The overlap guard runs whether or not a snap happened. Any placed control with an even
        ' second number (_2, _4, _6) at exactly the same Top and Left rejects the drop. The name
        ' test is needed because triangle43_4 has the even suffix 4 and has just been disabled, so
        ' it would otherwise match itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4" Then
                                triangle43_4.Enabled = True
                                ' Moving back to the start spot and leaving discards the
                                ' attachment found above. Flags already set to 1 never reach the
                                ' form or the counter.
                                triangle43_4.Top = triangle43_1.Top
                                triangle43_4.Left = triangle43_1.Left
                                triangle43_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        'mise en place opérateurs
        If trg1 = 1 Then
            ' A new calculseul form is built and shown for this attachment. It stays open after
            ' the local calc goes out of scope.
            calc = New calculseul
            calc.Show()
            ' Timer2 and valide are set the same way on each successful attachment, in all three
            ' modes.
            Timer2.Enabled = True
            valide.Text = "1"
            ' The first row pairs the placed piece's number with this piece's matching number.
            ' operation chooses the sign: 1 keeps a fixed order with +, 2 and 4 put the operand
            ' that compares greater first, and 3 picks the order at random.
            If operation = 1 Then
                'mise en place chiffres
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                'mise en place operateur
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The operand that compares greater goes first. For example, chiffre2d = 2 and
                ' chiffre1g = 4 give the row 4 - 2.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. A result of 1 keeps the placed piece's number first and
                ' 2 swaps the pair. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, with the operand that compares
                ' greater placed before the : sign.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' The second and third rows are filled only when their neighbour was found; otherwise
            ' the placeholder steps below cover them.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third row pairs chiffre4b, from the piece above, with chiffre1h, using the same
            ' ordering rule for each operation as the first row.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If

            End If
            ' A missing neighbour turns its row into / placeholders and disables its result box.
            ' As a result, resultat2 and resultat3 stay enabled only for rows that hold a real
            ' pair.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' When only the first row is in use, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by " x" in its
            ' m labels; for example, 3 gives "3 x". m1 and m2 are set whenever this branch runs,
            ' because the first row always exists once the form is built.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '3
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel window is used, now centred 30 pixels left of
                                ' the placed piece. Example: a piece placed at Left 100, Top 200
                                ' and a release at Left 62, Top 208 give offsets -8 and 8, so the
                                ' piece lands at Left 70, Top 200.
                                If (triangle43_4.Top - ctrl.Top <= 10) And (triangle43_4.Top - ctrl.Top >= -10) And (triangle43_4.Left - (ctrl.Left - 30) <= 10) And (triangle43_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' This mode accepts any couleur from 1 to 4, a wider rule than
                                    ' the 2-or-4 rule of the right-of mode.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_4.Top = ctrl.Top
                                        triangle43_4.Left = ctrl.Left - 30
                                        triangle43_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        ' As in the right-of mode, a couleur mismatch within range
                                        ' ends the handler before any other candidate is tried.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul
            If trg2 = 1 Then
                ' The second neighbour here is the placed piece exactly 30 pixels to the left at
                ' the same Top. It is read with suffix d, accepted only for couleur 2 or 4, and
                ' its value goes to chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle43_4.Left - 30 = ctrl2.Left) And triangle43_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            ' The piece is re-enabled because the snap in this
                                            ' mode disabled it before this check.
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check for a piece 53 pixels above is the same as in the right-of mode and also
            ' stores into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle43_4.Top - 53 = ctrl3.Top) And triangle43_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This is the same overlap guard as in the right-of mode. It also runs when trg2
            ' stayed 0, and then compares against the raw release position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4" Then
                                    triangle43_4.Enabled = True
                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    triangle43_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            'mise en place opérateurs
            If trg2 = 1 Then
                ' The form for this mode pairs chiffre2g with chiffre1d in row one, chiffre3d with
                ' chiffre1g in row two, and chiffre4b with chiffre1h in row three. The sign and
                ' ordering rules are the same as for calc.
                calc2 = New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    'mise en place chiffres
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    'mise en place operateur
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same coin toss decides the order for the x sign, drawn separately for
                    ' each row.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If

                End If
                ' The placeholder and disabling rules match the first mode, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' The m labels of rows two and three follow trd2 and trh2, just as they followed
                ' trd1 and trh1 for calc.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '2
        If trg1 = 0 And trg2 = 0 Then
            ' The below mode is tried only when neither side attachment happened. The piece snaps
            ' 53 pixels under a placed piece, whose value is read with suffix b.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the placed piece at the
                                ' same Left. Example: a piece placed at Top 200, Left 100 and a
                                ' release at Top 260, Left 95 give 260 - 200 - 53 = 7 and -5, both
                                ' within 10. The piece moves to Top 253, Left 100.
                                If (triangle43_4.Top - ctrl.Top - 53 <= 10) And (triangle43_4.Top - ctrl.Top - 53 >= -10) And (triangle43_4.Left - ctrl.Left <= 10) And (triangle43_4.Left - ctrl.Left >= -10) Then
                                    ' Only couleur 1 or 4 is accepted, the same rule the other
                                    ' modes apply to the piece above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre2b keeps the value from the piece above for the
                                        ' first row of calc3.
                                        chiffre2b = chiffreb
                                        triangle43_4.Top = ctrl.Top + 53
                                        triangle43_4.Left = ctrl.Left
                                        triangle43_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul
            If trg3 = 1 Then
                ' In this mode the left neighbour becomes the second row: 30 pixels left at the
                ' same Top, suffix d, couleur 2 or 4. It fills chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle43_4.Left - 30 = ctrl2.Left) And triangle43_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour becomes the third row: 30 pixels right, suffix g, couleur 1 to
            ' 4. Here trh3 marks that neighbour, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If ((triangle43_4.Left + 30 = ctrl3.Left) And triangle43_4.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                'grands triangles
            End If
            ' This is the same overlap guard again, keyed on the position just snapped, or on the
            ' release position if trg3 stayed 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4") Then
                                    triangle43_4.Enabled = True
                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    triangle43_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            'mise en place opérateurs
            If trg3 = 1 Then
                ' The rows for this mode are chiffre2b with chiffre1h, chiffre3d with chiffre1g,
                ' and chiffre4g with chiffre1d, with the same sign and ordering rules.
                calc3 = New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    'mise en place chiffres
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    'mise en place operateur
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If

                ' The third row uses chiffre4g from the right neighbour rather than a value from a
                ' piece above, as the other modes do.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If

                End If
                ' The placeholders are keyed on trd3 and trh3, as in the other modes.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False

                End If
                ' The m labels of rows two and three follow trd3 and trh3.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '1
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Reaching this point with no flag set means nothing was in range or the release was
            ' too low. The piece returns to triangle43_1's position and stays enabled, since only
            ' a snap disables it.
            triangle43_4.Top = triangle43_1.Top
            triangle43_4.Left = triangle43_1.Left
        End If
        ' The counter rises once per accepted drop. Rejected drops left earlier through Exit Sub
        ' and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            'compteur
            compteurtriangle = compteurtriangle + 1
            ' The running count is written to compteur.Text after each accepted drop; for example,
            ' a third accepted drop from a count of 0 shows 3.
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
