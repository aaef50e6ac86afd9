' Handles the release of a draggable triangle tile on Panel1 and tries to lock it against a
' disabled, already placed tile. Three placements are tried in turn: beside the candidate on its
' right, beside it on its left, then below it. Each later attempt runs only if the earlier ones
' did not lock. After a lock, the exact neighbours on the other two sides are checked, and a
' calculseul form opens with one arithmetic pair per matching edge. Colours and numbers pass
' through shared fields: couleur1 is set before couleur_triangle and couleur is read after it, and
' chiffre is set before chiffrage and chiffreg, chiffred or chiffreb is read after it. A rejected
' drop sends the tile back to triangle32_1's coordinates and ends the handler; a lock increments
' the tile counter.
Imports AxTransPicture
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Buttons other than 2 all reach the placement code below, but only button 1 also clears
    ''' _mouseDown.
    ''' </summary>
    Private Sub triangle32_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_2.MouseUpEvent


        ' A right-button release swaps this tile for triangle32_3 at its own position and brings
        ' that one to the front. The placement checks below do not run against triangle32_2.
        If e.button = 2 Then
            triangle32_2.Visible = False
            triangle32_3.Visible = True
            triangle32_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine shared flags say, for each of the three phases, whether the tile locked (trg)
        ' and whether the second (trd) and third (trh) neighbour checks matched. Later phases and
        ' the form-filling code test them, so they must be cleared on every release, or values
        ' from an earlier drop would leak in.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' chiffre1g, chiffre1d and chiffre1h are reset to 1 on each release. Each one is the
        ' second operand of a pair and is matched with the number read from the touching edge of a
        ' neighbour.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1

        '*****************************GAUCHE***************************************

        For a = 1 To 61

            ' Only odd-numbered tiles (_1, _3, _5) from triangle1 to triangle61 are lock
            ' candidates. Each name is searched for in Panel1.Controls, so one pass makes 183 full
            ' scans of the panel.
            For B = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & B

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled tile counts as placed. This tile can snap only while its Top
                        ' is above socle1.Top minus one tile height, so a drop in that bottom
                        ' strip never locks in this pass.
                        If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from character 9 removes the 8-character "triangle" prefix, so
                            ' "triangle12_5" gives "coul12_5d". couleur_triangle runs for every
                            ' disabled candidate, including ones far from the tile, and couleur
                            ' holds the result for the last one read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Snap window: the tile's Top must be within 10 px of the candidate's
                            ' Top, and its Left within 10 px of candidate.Left + 30, one step to
                            ' the candidate's right. Example: a candidate at Left 200, Top 100 and
                            ' a drop at Left 236, Top 95 give 6 and -5, so the tile snaps to Left
                            ' 230, Top 100.
                            If triangle32_2.Top - ctrl.Top <= 10 And triangle32_2.Top - ctrl.Top >= -10 And triangle32_2.Left - (ctrl.Left + 30) <= 10 And triangle32_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' On the candidate's "d" edge only codes 1 or 4 are accepted. Any
                                ' other code on a tile inside the window rejects the whole drop,
                                ' even if another candidate could have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage turns the name in chiffre into a value left in
                                    ' chiffred. chiffre2d keeps it as the first operand of pair
                                    ' one.
                                    chiffre2d = chiffred
                                    triangle32_2.Top = ctrl.Top
                                    triangle32_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The overlap guard
                                    ' below relies on this and skips triangle32_2 by name, because
                                    ' the tile now sits at its own position.
                                    triangle32_2.Enabled = False
                                    ' The scan does not stop at a match. A later candidate inside
                                    ' the window, measured from the new snapped position, would
                                    ' snap the tile again and overwrite chiffre2d.
                                    trg1 = 1

                                Else
                                    ' The tile has not been disabled on this path, so only its
                                    ' position is reset to triangle32_1's Top and Left.
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'triangle au dessus si pas de triangle à gauche
        If trg1 = 1 Then

            ' After a lock, this looks for a placed odd tile exactly one step to the right (Left +
            ' 30, same Top). Exact equality works here because the snap set the tile's position
            ' from the candidate's coordinates without rounding slack.
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                ' Same name building as above, with the "g" suffix, so the
                                ' neighbour's opposite edge code is read.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle32_2.Left + 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then

                                    ' The "g" edge must carry code 3 or 4. chiffre3g then becomes
                                    ' the first operand of pair two, and trd1 turns that row on in
                                    ' the form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' The snap already disabled the tile, so a rejection here
                                        ' must set Enabled back to True as well as moving the tile
                                        ' home. Otherwise the tile would stay marked as placed.
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        triangle32_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next

        End If

        'triangle à droite si pas de triangle en bas 
        If trg1 = 1 Then

            ' Checks a placed odd tile exactly 53 px higher at the same Left. That is the row step
            ' also used by the third phase's below-snap. Its "b" edge is read, and codes 2 or 4
            ' are accepted.
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle32_2.Top - 53 = ctrl3.Top And triangle32_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is the first operand of pair three, and trh1
                                        ' turns that row on in the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else

                                        ' As with the side neighbour, a mismatch re-enables the
                                        ' tile and sends it home before exiting, so no form opens
                                        ' and the counter does not change.
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        triangle32_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: if a placed even-numbered tile (_2, _4, _6) is at exactly the same Top
        ' and Left, the drop is undone. The name test is needed because triangle32_2 itself falls
        ' in this range (h = 32, i = 2) and is disabled at its own spot after a lock.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then

                                ' Undoing here re-enables the tile, moves it home and exits before
                                ' the form or the counter code, so a locked-but-overlapping drop
                                ' leaves no trace.
                                triangle32_2.Enabled = True
                                triangle32_2.Top = triangle32_1.Top
                                triangle32_2.Left = triangle32_1.Left
                                triangle32_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul form is created for each successful phase-one lock. Timer2 and valide are
        ' set before the operands are written into the form.
        If trg1 = 1 Then

            Dim cal As New calculseul

            cal.Show()
            Timer2.Enabled = True
            valide.Text = 1


            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Pair one always
            ' combines chiffre2d with chiffre1g; only their order changes.
            If operation = 1 Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the operand that compares larger goes first. For example, 7 and
                ' 3 always show as 7 - 3, whichever field holds 7. Equal values take the Else
                ' branch, which gives the same display.
                If chiffre2d > chiffre1g Then

                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g

                Else

                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d

                End If

                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so (3 - 1) * Rnd() + 1 lies in [1, 3) and Int
                ' gives 1 or 2. For example, Rnd 0.62 gives 2.24, so Mul is 2 and chiffre1g is
                ' shown first. Randomize reseeds from the system timer on every call.
                Randomize()
                Mul = Int((3 - 1) * Rnd() + 1)

                If Mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g

                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d

                End If

                cal.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then

                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g

                Else

                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d

                End If

                cal.signe1.Text = ":"

            End If

            ' Pair two is filled only if the right-hand neighbour matched. It follows the same
            ' four rules using chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d


                    Else

                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g

                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    Mul = Int((3 - 1) * Rnd() + 1)

                    If Mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d

                    Else

                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g

                    End If

                    cal.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d

                    Else

                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g

                    End If

                    cal.signe2.Text = ":"

                End If

            End If

            ' Pair three is filled only if the upper neighbour matched. It follows the same rules
            ' using chiffre4b and chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then

                    cal.chiffre5.Text = chiffre4b
                    cal.chiffre6.Text = chiffre1h
                    cal.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h

                    Else

                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b

                    End If

                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    Mul = Int((3 - 1) * Rnd() + 1)

                    If Mul = 1 Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h

                    Else

                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b

                    End If

                    cal.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h

                    Else

                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b

                    End If

                    cal.signe3.Text = ":"

                End If

            End If



            ' Rows for unmatched edges show "/" and have their answer box disabled, so only real
            ' pairs can be answered.
            If trd1 = 0 Then
                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If

            ' When only pair one exists, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' both of its m labels. Rows for unmatched pairs are left untouched.
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " x"
                cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " x"
                    cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " x"
                    cal.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ''''''''''''''droite'''''''''''''

        If trg1 = 0 Then
            'TRIANGLE DANS LE BON SENS DE LA ROTATION
            For a = 1 To 61

                ' Phase two runs only if phase one did not lock. The same odd-tile scan is used,
                ' but the tile must sit one step to the candidate's left, and the candidate's "g"
                ' edge is read with codes 3 or 4.
                For B = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & B

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: a candidate at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give 165 - 170 = -5 and 8, both inside the 10-px
                                ' window, so the tile snaps to Left 170, Top 100.
                                If triangle32_2.Top - ctrl.Top <= 10 And triangle32_2.Top - ctrl.Top >= -10 And triangle32_2.Left - (ctrl.Left - 30) <= 10 And triangle32_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_2.Top = ctrl.Top
                                        triangle32_2.Left = ctrl.Left - 30
                                        triangle32_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this phase and is never reset in
                                        ' this handler, so it keeps 1 through later releases.
                                        gauche = 1
                                    Else
                                        ' As in phase one, this rejection happens before any
                                        ' disable, so only the position is restored.
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle à droite
            If trg2 = 1 Then

                ' Looks for a placed neighbour exactly one step to the left (Left - 30, same Top).
                ' Its "d" edge must be 1 or 4, giving chiffre3d and trd2.
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle32_2.Left - 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'triangle en bas
            If trg2 = 1 Then

                ' Same upper-neighbour check as phase one, 53 px higher at the same Left with
                ' codes 2 or 4. Only one phase can fill chiffre4b per release, so sharing it with
                ' phase one does not clash.
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle32_2.Top - 53 = ctrl3.Top And triangle32_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same exact-overlap guard as after phase one, run against the phase-two position.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then

                                    triangle32_2.Enabled = True
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left
                                    triangle32_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The phase-two form pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h, using the same ordering rules for each operation.
            If trg2 = 1 Then

                Dim cal As New calculseul

                cal.Show()
                Timer2.Enabled = True
                valide.Text = 1


                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2g
                    cal.chiffre2.Text = chiffre1d
                    cal.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Subtraction again puts the operand that compares larger first.
                    If chiffre2g > chiffre1d Then

                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d

                    Else

                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g

                    End If

                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin toss as phase one: Mul is 1 or 2 with about equal odds.
                    Randomize()
                    Mul = Int((3 - 1) * Rnd() + 1)

                    If Mul = 1 Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d

                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g

                    End If

                    cal.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d

                    Else

                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g

                    End If

                    cal.signe1.Text = ":"

                End If

                ' Row two is written only if the left neighbour matched in this phase.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g


                        Else

                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d

                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        Mul = Int((3 - 1) * Rnd() + 1)

                        If Mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g

                        Else

                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d

                        End If

                        cal.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g

                        Else

                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d

                        End If

                        cal.signe2.Text = ":"

                    End If

                End If

                ' Row three is written only if the upper neighbour matched in this phase.
                If trh2 = 1 Then

                    If operation = 1 Then

                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                        cal.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h

                        Else

                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b

                        End If

                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        Mul = Int((3 - 1) * Rnd() + 1)

                        If Mul = 1 Then
                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h

                        Else

                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b

                        End If

                        cal.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h

                        Else

                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b

                        End If

                        cal.signe3.Text = ":"

                    End If

                End If

                ' Unmatched rows are blanked and disabled, exactly as in phase one.
                If trd2 = 0 Then
                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If

                ' Multiplier labels go only on rows that hold operands.
                If chiffremultiple = 1 Then

                    cal.m1.Text = nombrechiffre & " x"
                    cal.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        cal.m3.Text = nombrechiffre & " x"
                        cal.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        cal.m5.Text = nombrechiffre & " x"
                        cal.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        '------------------trh3-------
        If trg1 = 0 And trg2 = 0 Then
            'TRIANGLE DANS LE BON SENS DE LA ROTATION

            For a = 1 To 61

                ' Phase three runs only if neither side placement locked. The tile must sit
                ' directly below a candidate, one row step of 53 px at the same Left, and the
                ' candidate's "b" edge is read with codes 2 or 4.
                For B = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & B

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' Window: Top - candidate.Top - 53 and Left - candidate.Left must
                                ' both be within 10. Example: a candidate at Left 200, Top 100 and
                                ' a drop at Left 204, Top 160 give 7 and 4, so the tile snaps to
                                ' Left 200, Top 153.
                                If triangle32_2.Top - ctrl.Top - 53 <= 10 And triangle32_2.Top - ctrl.Top - 53 >= -10 And triangle32_2.Left - ctrl.Left <= 10 And triangle32_2.Left - ctrl.Left >= -10 Then


                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle32_2.Top = ctrl.Top + 53
                                        triangle32_2.Left = ctrl.Left
                                        triangle32_2.Enabled = False
                                        ' trg3 marks the lock. Only this phase uses chiffre2b,
                                        ' which becomes the first operand of pair one.
                                        trg3 = 1
                                    Else
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle à droite
            If trg3 = 1 Then

                ' The left neighbour (Left - 30, same Top) must have code 1 or 4 on its "d" edge,
                ' giving chiffre3d and trd3.
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle32_2.Left - 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'triangle à gauche
            If trg3 = 1 Then

                ' Despite the flag name, trh3 records a side neighbour: one step to the right
                ' (Left + 30, same Top), whose "g" edge must be 3 or 4, giving chiffre4g.
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle32_2.Left + 30 = ctrl3.Left And triangle32_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same exact-overlap guard, applied to the position below the candidate.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then

                                    triangle32_2.Enabled = True
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left
                                    triangle32_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The phase-three form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim cal As New calculseul

                cal.Show()
                Timer2.Enabled = True
                valide.Text = 1


                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2b
                    cal.chiffre2.Text = chiffre1h
                    cal.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The operand that compares larger goes first for subtraction.
                    If chiffre2b > chiffre1h Then

                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h

                    Else

                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b

                    End If

                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    Mul = Int((3 - 1) * Rnd() + 1)

                    If Mul = 1 Then
                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h

                    Else

                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b

                    End If

                    cal.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h

                    Else

                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b

                    End If

                    cal.signe1.Text = ":"

                End If

                ' Row two is written only if the left neighbour matched in this phase.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g


                        Else

                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d

                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        Mul = Int((3 - 1) * Rnd() + 1)

                        If Mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g

                        Else

                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d

                        End If

                        cal.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g

                        Else

                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d

                        End If

                        cal.signe2.Text = ":"

                    End If

                End If

                ' Row three is written only if the right neighbour matched. It uses chiffre4g and
                ' chiffre1d rather than the upper-edge values of the other phases.
                If trh3 = 1 Then


                    If operation = 1 Then

                        cal.chiffre5.Text = chiffre4g
                        cal.chiffre6.Text = chiffre1d
                        cal.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d

                        Else

                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g

                        End If

                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        Mul = Int((3 - 1) * Rnd() + 1)

                        If Mul = 1 Then
                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d

                        Else

                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g

                        End If

                        cal.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d

                        Else

                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g

                        End If

                        cal.signe3.Text = ":"

                    End If

                End If

                ' Unmatched rows are blanked and disabled as in the other phases.
                If trd3 = 0 Then
                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If


                ' Multiplier labels go only on filled rows.
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x"
                    cal.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        cal.m3.Text = nombrechiffre & " x"
                        cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal.m5.Text = nombrechiffre & " x"
                        cal.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' If no phase locked, the tile goes home. This covers drops out of range of every
        ' candidate and drops in the strip above socle1.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_2.Top = triangle32_1.Top
            triangle32_2.Left = triangle32_1.Left
        End If

        ' Only a lock that survived every colour and overlap check reaches here, because every
        ' rejection path exits earlier. compteurtriangle goes up by one per such drop, and
        ' compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
