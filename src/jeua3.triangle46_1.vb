' Handles the release of the draggable piece triangle46_1 on Panel1. It tries to snap the piece
' onto an already placed piece, checks the neighbours it would then touch, and on success opens a
' new calculseul form filled with number pairs. Three placements are tried in turn: to the right
' of a placed piece, to its left, then above it. Each later placement runs only if the earlier
' ones found no anchor. Every check sets couleur1 before calling couleur_triangle and reads
' couleur, and sets chiffre before calling chiffrage and reads chiffred, chiffreg or chiffreh, so
' these shared fields carry values between the calls. A rejected fit sends the piece back to
' triangle46_2's position and ends the handler, while a successful fit adds one to the count shown
' in compteur.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece. Only e.button values 1 and 2 are tested, so any
    ''' other button goes straight to the placement checks with _mouseDown left as it was.
    ''' </summary>
    Private Sub triangle46_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_1.MouseUpEvent

        ' The right button swaps this piece for triangle46_2 and brings that one to the front. The
        ' placement checks below do not run.
        If e.button = 2 Then
            triangle46_1.Visible = False
            triangle46_2.Visible = True
            triangle46_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Clearing _mouseDown here ends the drag state for button 1 only.
            _mouseDown = False
        End If


        ' These flags are not declared in this handler and keep their values between releases, so
        ' all nine are cleared before any check. For placements 1, 2 and 3 they record whether an
        ' anchor (trg), a side neighbour (trd) or a piece below (trh) was matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' The piece's own three numbers are set again on every release. The code pairs chiffre1g
        ' with a piece touching its left side, chiffre1d with one touching its right side, and
        ' chiffre1b with the piece below it.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 3


        ' First placement, to the right of a placed piece. Each name from triangle1_2 to
        ' triangle61_6 (183 names, even suffixes only) is built and then looked up by walking all
        ' of Panel1's controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Mid from position 9 drops the eight letters of "triangle", so triangle12_4 gives
                ' "12_4" and couleur1 becomes "coul12_4d". The length 12 simply takes the rest of
                ' the name.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, because a piece is disabled once
                        ' it snaps. The anchor's Top must also lie more than one piece height
                        ' (triangle1_1.height) above socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Target is ctrl.Left + 30 at the same Top, with 10 units of slack
                            ' each way. Example: an anchor at Left 100, Top 200 gives a target of
                            ' 130, 200. A drop at 137, 195 differs by 7 and -5, so the piece snaps
                            ' to 130, 200.
                            If triangle46_1.Top - ctrl.Top <= 10 And triangle46_1.Top - ctrl.Top >= -10 And triangle46_1.Left - (ctrl.Left + 30) <= 10 And triangle46_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any of the four couleur values for the anchor's d-suffixed name
                                ' accepts the fit. Any other value rejects the drop and sends the
                                ' piece back.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set just before chiffrage so that chiffred
                                    ' belongs to this anchor. It is copied to chiffre2d at once
                                    ' because later chiffrage calls write chiffred, chiffreg or
                                    ' chiffreh again.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly on the target and disables
                                    ' it. This marks it as placed in the same way the scans test
                                    ' other pieces.
                                    triangle46_1.Top = ctrl.Top
                                    triangle46_1.Left = ctrl.Left + 30
                                    triangle46_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' triangle46_2's position is where the piece goes on every
                                    ' rejection in this handler.
                                    triangle46_1.Top = triangle46_2.Top
                                    triangle46_1.Left = triangle46_2.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With an anchor found, looks for a placed even-numbered piece touching the right side:
        ' exactly Left + 30 at the same Top. No slack is needed here because the piece has already
        ' snapped onto the grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle46_1.Left + 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then
                                    ' The neighbour's g-suffixed couleur must be 2 or 4. Otherwise
                                    ' the piece is re-enabled and sent back, which undoes the snap
                                    ' made above.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g feeds the second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle46_1.Top = triangle46_2.Top
                                        triangle46_1.Left = triangle46_2.Left
                                        triangle46_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed piece directly below: Top exactly 53 more at the same Left. Its
        ' h-suffixed couleur must be 1 or 4, or the snap is undone.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle46_1.Top + 53 = ctrl3.Top And triangle46_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h feeds the third row of the form.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle46_1.Top = triangle46_2.Top
                                        triangle46_1.Left = triangle46_2.Left
                                        triangle46_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Rejects the fit if an odd-numbered placed piece already sits on exactly this spot. The
        ' name test skips triangle46_1 itself, which is odd-numbered and now disabled. Re-enabling
        ' it makes the piece movable again before it is sent back.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
                                triangle46_1.Enabled = True
                                triangle46_1.Top = triangle46_2.Top
                                triangle46_1.Left = triangle46_2.Left
                                triangle46_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A new calculseul form is opened for this fit. Its first row pairs the anchor's chiffre2d
        ' with chiffre1g. operation chooses the sign: 1 gives "+" in fixed order, 2 "-" and 4 ":"
        ' with the larger number first, and 3 "x" in random order.
        If trg1 = 1 Then
            Dim calculseun As New calculseul

            calculseun.Show()
            If operation = 1 Then
                calculseun.chiffre1.Text = chiffre2d
                calculseun.chiffre2.Text = chiffre1g
                calculseun.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: operation 2 with chiffre2d 5 and chiffre1g 2 gives 5 - 2. With
                ' chiffre2d 1 the else branch gives 2 - 1, so the larger value stays on the left.
                If chiffre2d > chiffre1g Then
                    calculseun.chiffre1.Text = chiffre2d
                    calculseun.chiffre2.Text = chiffre1g

                Else
                    calculseun.chiffre1.Text = chiffre1g
                    calculseun.chiffre2.Text = chiffre2d
                End If
                calculseun.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies from
                ' 1 up to 3 and Int gives 1 or 2. For example, 0.73 gives 2.46, so mul is 2 and
                ' chiffre1g comes first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseun.chiffre1.Text = chiffre2d
                    calculseun.chiffre2.Text = chiffre1g
                Else
                    calculseun.chiffre1.Text = chiffre1g
                    calculseun.chiffre2.Text = chiffre2d
                End If
                calculseun.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseun.chiffre1.Text = chiffre2d
                    calculseun.chiffre2.Text = chiffre1g

                Else
                    calculseun.chiffre1.Text = chiffre1g
                    calculseun.chiffre2.Text = chiffre2d
                End If
                calculseun.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-side neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d, using the same sign and ordering rules as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseun.chiffre3.Text = chiffre3g
                    calculseun.chiffre4.Text = chiffre1d
                    calculseun.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseun.chiffre3.Text = chiffre3g
                        calculseun.chiffre4.Text = chiffre1d
                    Else
                        calculseun.chiffre3.Text = chiffre1d
                        calculseun.chiffre4.Text = chiffre3g
                    End If
                    calculseun.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The generator is reseeded before each random order, just as for the first
                    ' row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseun.chiffre3.Text = chiffre3g
                        calculseun.chiffre4.Text = chiffre1d
                    Else
                        calculseun.chiffre3.Text = chiffre1d
                        calculseun.chiffre4.Text = chiffre3g
                    End If
                    calculseun.signe2.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then
                        calculseun.chiffre3.Text = chiffre3g
                        calculseun.chiffre4.Text = chiffre1d
                    Else
                        calculseun.chiffre3.Text = chiffre1d
                        calculseun.chiffre4.Text = chiffre3g
                    End If
                    calculseun.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the piece below, chiffre4h, with chiffre1b, using the same rules
            ' again.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseun.chiffre5.Text = chiffre4h
                    calculseun.chiffre6.Text = chiffre1b
                    calculseun.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseun.chiffre5.Text = chiffre4h
                        calculseun.chiffre6.Text = chiffre1b
                    Else
                        calculseun.chiffre5.Text = chiffre1b
                        calculseun.chiffre6.Text = chiffre4h
                    End If
                    calculseun.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseun.chiffre5.Text = chiffre4h
                        calculseun.chiffre6.Text = chiffre1b
                    Else
                        calculseun.chiffre5.Text = chiffre1b
                        calculseun.chiffre6.Text = chiffre4h
                    End If
                    calculseun.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseun.chiffre5.Text = chiffre4h
                        calculseun.chiffre6.Text = chiffre1b
                    Else
                        calculseun.chiffre5.Text = chiffre1b
                        calculseun.chiffre6.Text = chiffre4h
                    End If
                    calculseun.signe3.Text = ":"
                End If
            End If


            ' A row with no matched neighbour shows "/" in every box, and its answer box resultat2
            ' or resultat3 is disabled.
            If trd1 = 0 Then
                calculseun.chiffre3.Text = "/"
                calculseun.chiffre4.Text = "/"
                calculseun.resultat2.Text = "/"
                calculseun.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseun.chiffre5.Text = "/"
                calculseun.chiffre6.Text = "/"
                calculseun.resultat3.Text = "/"
                calculseun.resultat3.Enabled = False
            End If
            ' When neither neighbour matched, total is disabled as well, leaving only the first
            ' row to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseun.total.Text = "/"
                calculseun.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre & " x" in its m
            ' labels. With nombrechiffre 3, m1 reads "3 x". Rows shown as "/" keep their m labels
            ' untouched.
            If chiffremultiple = 1 Then
                calculseun.m1.Text = nombrechiffre & " x"
                calculseun.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseun.m3.Text = nombrechiffre & " x"
                    calculseun.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseun.m5.Text = nombrechiffre & " x"
                    calculseun.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second placement, to the left of a placed piece. It runs only when no right-side anchor
        ' was found. The target is ctrl.Left - 30 at the same Top, and the anchor's g-suffixed
        ' couleur is tested.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: an anchor at Left 200 gives a target Left of 170. A
                                ' drop at Left 175 differs by 5, so the piece snaps to 170 if its
                                ' Top is within 10 as well.
                                If triangle46_1.Top - ctrl.Top <= 10 And triangle46_1.Top - ctrl.Top >= -10 And triangle46_1.Left - (ctrl.Left - 30) <= 10 And triangle46_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only couleur 2 or 4 accepts a fit against the anchor's g
                                    ' side. Any other value sends the piece back before it is
                                    ' disabled.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_1.Top = ctrl.Top
                                        triangle46_1.Left = ctrl.Left - 30
                                        triangle46_1.Enabled = False
                                        trg2 = 1
                                        ' This handler sets gauche to 1 on this fit but does not
                                        ' read it itself.
                                        gauche = 1
                                    Else
                                        triangle46_1.Top = triangle46_2.Top
                                        triangle46_1.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece touching the left side: exactly Left - 30 at the same Top.
            ' Any of the four couleur values on its d-suffixed name is accepted; any other value
            ' undoes the snap.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle46_1.Left - 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d feeds the second row, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_1.Top = triangle46_2.Top
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The below check is the same as in the first placement: Top + 53 at the same Left,
            ' with couleur 1 or 4 on the h-suffixed name. It records the result in chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle46_1.Top + 53 = ctrl3.Top And triangle46_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle46_1.Top = triangle46_2.Top
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Runs the same overlap test as the first placement. An odd-numbered placed piece on
            ' exactly this spot undoes the snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
                                    triangle46_1.Enabled = True
                                    triangle46_1.Top = triangle46_2.Top
                                    triangle46_1.Left = triangle46_2.Left
                                    triangle46_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form's first row pairs the anchor's chiffre2g with chiffre1d, because the anchor
            ' now touches the piece's right side.
            If trg2 = 1 Then
                Dim calculseud As New calculseul

                calculseud.Show()
                If operation = 1 Then
                    calculseud.chiffre1.Text = chiffre2g
                    calculseud.chiffre2.Text = chiffre1d
                    calculseud.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The subtraction ordering follows the same pattern: chiffre2g 3 against
                    ' chiffre1d 6 gives 6 - 3.
                    If chiffre2g > chiffre1d Then
                        calculseud.chiffre1.Text = chiffre2g
                        calculseud.chiffre2.Text = chiffre1d

                    Else
                        calculseud.chiffre1.Text = chiffre1d
                        calculseud.chiffre2.Text = chiffre2g
                    End If
                    calculseud.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseud.chiffre1.Text = chiffre2g
                        calculseud.chiffre2.Text = chiffre1d
                    Else
                        calculseud.chiffre1.Text = chiffre1d
                        calculseud.chiffre2.Text = chiffre2g
                    End If
                    calculseud.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseud.chiffre1.Text = chiffre2g
                        calculseud.chiffre2.Text = chiffre1d

                    Else
                        calculseud.chiffre1.Text = chiffre1d
                        calculseud.chiffre2.Text = chiffre2g
                    End If
                    calculseud.signe1.Text = ":"
                End If

                ' The second row pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseud.chiffre3.Text = chiffre3d
                        calculseud.chiffre4.Text = chiffre1g
                        calculseud.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseud.chiffre3.Text = chiffre3d
                            calculseud.chiffre4.Text = chiffre1g
                        Else
                            calculseud.chiffre3.Text = chiffre1g
                            calculseud.chiffre4.Text = chiffre3d
                        End If
                        calculseud.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseud.chiffre3.Text = chiffre3d
                            calculseud.chiffre4.Text = chiffre1g
                        Else
                            calculseud.chiffre3.Text = chiffre1g
                            calculseud.chiffre4.Text = chiffre3d
                        End If
                        calculseud.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseud.chiffre3.Text = chiffre3d
                            calculseud.chiffre4.Text = chiffre1g
                        Else
                            calculseud.chiffre3.Text = chiffre1g
                            calculseud.chiffre4.Text = chiffre3d
                        End If
                        calculseud.signe2.Text = ":"
                    End If
                End If

                ' The third row pairs the piece below, chiffre4h, with chiffre1b, exactly as in
                ' the first placement.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseud.chiffre5.Text = chiffre4h
                        calculseud.chiffre6.Text = chiffre1b
                        calculseud.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseud.chiffre5.Text = chiffre4h
                            calculseud.chiffre6.Text = chiffre1b
                        Else
                            calculseud.chiffre5.Text = chiffre1b
                            calculseud.chiffre6.Text = chiffre4h
                        End If
                        calculseud.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseud.chiffre5.Text = chiffre4h
                            calculseud.chiffre6.Text = chiffre1b
                        Else
                            calculseud.chiffre5.Text = chiffre1b
                            calculseud.chiffre6.Text = chiffre4h
                        End If
                        calculseud.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseud.chiffre5.Text = chiffre4h
                            calculseud.chiffre6.Text = chiffre1b
                        Else
                            calculseud.chiffre5.Text = chiffre1b
                            calculseud.chiffre6.Text = chiffre4h
                        End If
                        calculseud.signe3.Text = ":"
                    End If
                End If


                ' Placeholders and disabled answer boxes follow the same rules as for the first
                ' placement, using trd2 and trh2.
                If trd2 = 0 Then
                    calculseud.chiffre3.Text = "/"
                    calculseud.chiffre4.Text = "/"
                    calculseud.resultat2.Text = "/"
                    calculseud.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseud.chiffre5.Text = "/"
                    calculseud.chiffre6.Text = "/"
                    calculseud.resultat3.Text = "/"
                    calculseud.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseud.total.Text = "/"
                    calculseud.total.Enabled = False
                End If
                ' The m labels are filled the same way, but only for rows whose neighbour matched.
                If chiffremultiple = 1 Then
                    calculseud.m1.Text = nombrechiffre & " x"
                    calculseud.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseud.m3.Text = nombrechiffre & " x"
                        calculseud.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseud.m5.Text = nombrechiffre & " x"
                        calculseud.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If






        ' Third placement, directly above a placed piece. It runs only when neither side placement
        ' found an anchor. The test works on Top - (ctrl.Top - 53). Example: with ctrl.Top 300 and
        ' a drop at Top 250 the difference is 3, so the piece snaps to Top 247 at the anchor's
        ' Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle46_1.Top - ctrl.Top + 53 <= 10 And triangle46_1.Top - ctrl.Top + 53 >= -10 And triangle46_1.Left - ctrl.Left <= 10 And triangle46_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h-suffixed couleur must be 1 or 4, the same
                                    ' values the below checks in the other placements accept.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h feeds the first row, paired with chiffre1b
                                        ' because the anchor lies below the piece.
                                        chiffre2h = chiffreh
                                        triangle46_1.Top = ctrl.Top - 53
                                        triangle46_1.Left = ctrl.Left
                                        triangle46_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_1.Top = triangle46_2.Top
                                        triangle46_1.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece touching the left side at exactly Left - 30. Any couleur 1
            ' to 4 on its d-suffixed name is accepted; any other value re-enables the piece and
            ' sends it back.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle46_1.Left - 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_1.Top = triangle46_2.Top
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then a placed piece touching the right side at exactly Left + 30 is checked with its
            ' g-suffixed couleur. That value must be 2 or 4, as in the first placement.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle46_1.Left + 30 = ctrl3.Left And triangle46_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle46_1.Top = triangle46_2.Top
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Runs the same overlap test again. An odd-numbered placed piece already on this spot
            ' undoes the snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
                                    triangle46_1.Enabled = True
                                    triangle46_1.Top = triangle46_2.Top
                                    triangle46_1.Left = triangle46_2.Left
                                    triangle46_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the anchor's chiffre2h with chiffre1b, using the sign and
            ' ordering rules of the other two forms.
            If trg3 = 1 Then
                Dim calculseul As New calculseul

                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b

                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b

                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' The second row is filled when trd3 is 1. It pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled when trh3 is 1. It pairs chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If


                ' Unmatched rows get "/" and disabled answer boxes. total is disabled only when
                ' both side rows are empty.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The m labels are filled for the first row and for each matched row, as in the
                ' other two forms.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' One successful placement adds one to compteurtriangle, and compteur shows the new count.
        ' Rejected fits leave through Exit Sub earlier and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop near no placed piece matches no anchor and also returns to triangle46_2's
        ' position. The piece was never disabled in this case, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_1.Top = triangle46_2.Top
            triangle46_1.Left = triangle46_2.Left
        End If


    End Sub
End Class
