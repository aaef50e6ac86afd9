' Handles a mouse release on triangle29_4: a right release swaps it for triangle29_5, and any
' other release tries to lock it next to an already disabled control in Panel1, then opens a
' calculseul form showing the sums that placement forms. Placement is tried in a fixed order. The
' first pass looks for an anchor 30 px to the left, the second for one 30 px to the right, and the
' third for one 53 px above. Each pass snaps on a match within 10 px, then checks the other two
' neighbours by exact coordinates and rejects an overlap with a disabled even-suffix control. A
' side matches only when couleur, tested after couleur_triangle is called with that side's name in
' couleur1, allows it; chiffrage then supplies the neighbour's number for the form. The flags trg1
' to trh3 record which pass and which neighbours succeeded. Any failed check sends the control
' back to triangle29_1's position and leaves the handler early.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only button 2 returns at once; every other button code goes on to the placement passes. None
    ''' of the values this method reads or writes are declared in it (operation, couleur, chiffre,
    ''' the chiffre2x to chiffre4x values, compteurtriangle), so they persist between releases and
    ''' between handlers.
    ''' </summary>
    Private Sub triangle29_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_4.MouseUpEvent

        ' Button codes follow the ActiveX convention: 1 is left, 2 is right. A right release hides
        ' this piece and shows triangle29_5 in front of the others. The placement logic below does
        ' not run on triangle29_4.
        If e.button = 2 Then
            triangle29_4.Visible = False
            triangle29_5.Visible = True
            triangle29_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release with any other non-right button leaves
        ' it unchanged but still runs the placement below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags restart at 0 on each release. In each pass the g flag marks the snap to
        ' the anchor, and the d and h flags mark the two follow-up neighbours. Pass gating, the
        ' form rows and the final counter all read these flags, so stale values from an earlier
        ' drop would open wrong rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers. chiffre1g is always paired with a neighbour on the
        ' left, chiffre1d with one on the right and chiffre1h with one above, in all three passes.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1h = 3
        'trianglegauche
        For a = 1 To 61
            ' First pass, anchor on the left. Only suffixes 1, 3 and 5 are scanned, for indexes 1
            ' to 61, giving 183 candidate names; triangle29_4 has an even suffix and so never
            ' meets itself here.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Every candidate name walks the whole of Panel1.Controls, so one loop makes 183
                ' full walks of the panel.
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed. The second test lets snapping
                        ' happen only when the drop is higher than socle1's top minus one piece
                        ' height. A lower drop skips every pass and ends at the home reset near
                        ' the bottom.
                        If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the index part: "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d", the anchor's d side, which is paired with chiffre1g.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is tested only
                            ' after it; the colour test below depends on that order.
                            couleur_triangle()
                            ' The target spot is 30 px right of the anchor at the same Top,
                            ' accepted within 10 px on each axis. With the anchor at Top 205, Left
                            ' 310, a drop at Top 212, Left 341 gives differences of 7 and 1 and
                            ' snaps to Top 205, Left 340. A drop at Left 352 gives 12 and is
                            ' ignored.
                            If triangle29_4.Top - ctrl.Top <= 10 And triangle29_4.Top - ctrl.Top >= -10 And triangle29_4.Left - (ctrl.Left + 30) <= 10 And triangle29_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side matches only colour codes 3 and 4. Across the handler,
                                ' g sides accept 2 or 4 and b sides accept 1 or 4, so code 4 fits
                                ' any side. A mismatch within range rejects the drop outright; no
                                ' further anchors are tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre receives the same side name as couleur1. After
                                    ' chiffrage, the number for a d side is read from chiffred and
                                    ' kept in chiffre2d for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the follow-up
                                    ' checks use plain equality (Left + 30, Top - 53) instead of a
                                    ' tolerance.
                                    triangle29_4.Top = ctrl.Top
                                    triangle29_4.Left = ctrl.Left + 30

                                    ' Disabling marks triangle29_4 as placed. From here on, each
                                    ' rejection must set Enabled back to True, and the overlap
                                    ' check must exclude this control's own name.
                                    triangle29_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejection sends the piece back to triangle29_1's position.
                                    ' Exit Sub skips the remaining checks, the form and the
                                    ' counter.
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If

                Next
            Next
        Next
        ' Second neighbour for the first pass: a disabled odd-suffix control exactly 30 px to the
        ' right at the same Top. This loop runs only after a snap, so only a control on the same
        ' grid can match.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' couleur1 now names the neighbour's g side, the one paired with
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle29_4.Left + 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then
                                    ' A g side matches only codes 2 and 4. A control that is not
                                    ' exactly in position is ignored and leaves trd1 at 0, which
                                    ' keeps row 2 off.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the neighbour's number for row 2 of the
                                        ' form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap must undo both the position,
                                        ' taken from triangle29_1, and the Enabled = False set
                                        ' during the snap.
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        triangle29_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Third neighbour for the first pass: a control exactly 53 px above at the same Left,
        ' tested on its b side. A match fills chiffre4b and sets trh1 for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With triangle29_4 snapped to Top 205, Left 340, only a control
                                ' at Top 152, Left 340 qualifies.
                                If triangle29_4.Top - 53 = ctrl3.Top And triangle29_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        ' The same two-part undo as for the right-hand neighbour.
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        triangle29_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check: a disabled control with suffix 2, 4 or 6 at exactly the same coordinates
        ' means the spot is taken. It runs even when trg1 is 0, and then compares the unsnapped
        ' drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' triangle29_4 is in this even-suffix set and is disabled after a
                            ' snap. Without the name test it would always collide with itself and
                            ' undo every snap.
                            If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then
                                ' An overlap returns the piece, re-enabled, to triangle29_1's
                                ' position and leaves before the form or counter are touched.
                                triangle29_4.Enabled = True
                                triangle29_4.Top = triangle29_1.Top
                                triangle29_4.Left = triangle29_1.Left
                                triangle29_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        'apparitiondecalculetresultat
        If trg1 = 1 Then

            ' A new calculseul form is created for every accepted placement. Show opens it without
            ' blocking, so the labels below are filled while it is already visible.
            Dim calculseulautriangle29 As New calculseul
            calculseulautriangle29.Show()
            ' operation picks the arithmetic for every row: 1 shows "+", 2 "-", 3 "x" and 4 ":".
            ' Any other value leaves that row's operands and sign as the form created them.
            If operation = 1 Then
                ' For addition, the anchor's number always comes first, followed by this piece's
                ' chiffre1g.
                calculseulautriangle29.chiffre1.Text = chiffre2d
                calculseulautriangle29.chiffre2.Text = chiffre1g
                calculseulautriangle29.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is not negative.
                ' chiffre2d 5 against chiffre1g 3 shows 5 - 3, while chiffre2d 2 shows 3 - 2. On a
                ' tie the Else branch shows the same value twice.
                If chiffre2d > chiffre1g Then
                    calculseulautriangle29.chiffre1.Text = chiffre2d
                    calculseulautriangle29.chiffre2.Text = chiffre1g
                Else
                    calculseulautriangle29.chiffre1.Text = chiffre1g
                    calculseulautriangle29.chiffre2.Text = chiffre2d
                End If


                calculseulautriangle29.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd returns a value in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2: Rnd 0.73 gives Int(2.46) = 2 and puts chiffre1g first, while Rnd
                ' 0.31 gives 1 and keeps the anchor's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseulautriangle29.chiffre1.Text = chiffre2d
                    calculseulautriangle29.chiffre2.Text = chiffre1g
                Else
                    calculseulautriangle29.chiffre1.Text = chiffre1g
                    calculseulautriangle29.chiffre2.Text = chiffre2d
                End If


                calculseulautriangle29.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division, like subtraction, shows the larger number first.
                If chiffre2d > chiffre1g Then
                    calculseulautriangle29.chiffre1.Text = chiffre2d
                    calculseulautriangle29.chiffre2.Text = chiffre1g
                Else
                    calculseulautriangle29.chiffre1.Text = chiffre1g
                    calculseulautriangle29.chiffre2.Text = chiffre2d
                End If

                calculseulautriangle29.signe1.Text = ":"
            End If

            'hautdivision
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseulautriangle29.chiffre3.Text = chiffre3g
                    calculseulautriangle29.chiffre4.Text = chiffre1d
                    calculseulautriangle29.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseulautriangle29.chiffre3.Text = chiffre3g
                        calculseulautriangle29.chiffre4.Text = chiffre1d
                    Else
                        calculseulautriangle29.chiffre3.Text = chiffre1d
                        calculseulautriangle29.chiffre4.Text = chiffre3g
                    End If


                    calculseulautriangle29.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own draw, so the rows of one form can show different
                    ' operand orders for multiplication.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulautriangle29.chiffre3.Text = chiffre3g
                        calculseulautriangle29.chiffre4.Text = chiffre1d
                    Else
                        calculseulautriangle29.chiffre3.Text = chiffre1d
                        calculseulautriangle29.chiffre4.Text = chiffre3g
                    End If


                    calculseulautriangle29.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseulautriangle29.chiffre3.Text = chiffre3g
                        calculseulautriangle29.chiffre4.Text = chiffre1d
                    Else
                        calculseulautriangle29.chiffre3.Text = chiffre1d
                        calculseulautriangle29.chiffre4.Text = chiffre3g
                    End If


                    calculseulautriangle29.signe2.Text = ":"
                End If
            End If
            'haut division bas
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseulautriangle29.chiffre5.Text = chiffre4b
                    calculseulautriangle29.chiffre6.Text = chiffre1h
                    calculseulautriangle29.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseulautriangle29.chiffre5.Text = chiffre4b
                        calculseulautriangle29.chiffre6.Text = chiffre1h
                    Else
                        calculseulautriangle29.chiffre5.Text = chiffre1h
                        calculseulautriangle29.chiffre6.Text = chiffre4b
                    End If


                    calculseulautriangle29.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulautriangle29.chiffre5.Text = chiffre4b
                        calculseulautriangle29.chiffre6.Text = chiffre1h
                    Else
                        calculseulautriangle29.chiffre5.Text = chiffre1h
                        calculseulautriangle29.chiffre6.Text = chiffre4b
                    End If


                    calculseulautriangle29.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseulautriangle29.chiffre5.Text = chiffre4b
                        calculseulautriangle29.chiffre6.Text = chiffre1h
                    Else
                        calculseulautriangle29.chiffre5.Text = chiffre1h
                        calculseulautriangle29.chiffre6.Text = chiffre4b
                    End If


                    calculseulautriangle29.signe3.Text = ":"
                End If
            End If


            ' A row whose neighbour did not match shows "/" in both operand labels and in its
            ' result field, and that result field is disabled. Its sign label is left as created.
            If trd1 = 0 Then
                calculseulautriangle29.chiffre3.Text = "/"
                calculseulautriangle29.chiffre4.Text = "/"
                calculseulautriangle29.resultat2.Text = "/"
                calculseulautriangle29.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseulautriangle29.chiffre5.Text = "/"
                calculseulautriangle29.chiffre6.Text = "/"
                calculseulautriangle29.resultat3.Text = "/"
                calculseulautriangle29.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing. With just row 1 active
            ' there is nothing to total.
            If trd1 = 0 And trh1 = 0 Then
                calculseulautriangle29.total.Text = "/"
                calculseulautriangle29.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each active row get nombrechiffre
            ' followed by " x". m1 and m2 are always set because row 1 exists whenever the form
            ' opens; m3 to m6 are set only for matched rows.
            If chiffremultiple = 1 Then
                calculseulautriangle29.m1.Text = nombrechiffre & " x"
                calculseulautriangle29.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseulautriangle29.m3.Text = nombrechiffre & " x"
                    calculseulautriangle29.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseulautriangle29.m5.Text = nombrechiffre & " x"
                    calculseulautriangle29.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' Second pass, tried only when the first did not snap: the anchor lies to the right, so
        ' this piece goes 30 px to its left. Its flags are trg2, trd2 and trh2.
        If trg1 = 0 Then

            'triangledroit
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            ' The same placed-control and drop-height conditions as in the first
                            ' pass.
                            If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor's g side is tested, since its number is paired
                                ' with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' With the anchor at Top 205, Left 310, the target is Top 205,
                                ' Left 280. A drop at Top 198, Left 289 differs by -7 and 9 and
                                ' snaps there.
                                If triangle29_4.Top - ctrl.Top <= 10 And triangle29_4.Top - ctrl.Top >= -10 And triangle29_4.Left - (ctrl.Left - 30) <= 10 And triangle29_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g feeds row 1 of this pass's form.
                                        chiffre2g = chiffreg
                                        triangle29_4.Top = ctrl.Top
                                        triangle29_4.Left = ctrl.Left - 30

                                        triangle29_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here; this handler never reads
                                        ' or clears it.
                                        gauche = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' Follow-up neighbour on the left: a control exactly 30 px left at the same Top,
            ' tested on its d side with codes 3 or 4. Its number goes to chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_4.Left - 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The undo must also re-enable the piece, because the
                                            ' snap above disabled it.
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Control exactly 53 px above, on its b side. It fills chiffre4b and trh2 for row 3;
            ' the first pass cannot have set chiffre4b on this release, because its trg1 was 0.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle29_4.Top - 53 = ctrl3.Top And triangle29_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            'haut
                                            trh2 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' The same overlap rule and self-exclusion as in the first pass.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then
                                    triangle29_4.Enabled = True
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    triangle29_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            'apparitiondecalculetresultat
            If trg2 = 1 Then

                ' This form has the same layout as the first pass's form, but row 1 pairs
                ' chiffre2g with chiffre1d and row 2 pairs chiffre3d with chiffre1g.
                Dim calculseulautriangle29triangledroit As New calculseul
                calculseulautriangle29triangledroit.Show()
                If operation = 1 Then
                    calculseulautriangle29triangledroit.chiffre1.Text = chiffre2g
                    calculseulautriangle29triangledroit.chiffre2.Text = chiffre1d
                    calculseulautriangle29triangledroit.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first, e.g. chiffre2g 4 against chiffre1d 7 shows 7 -
                    ' 4.
                    If chiffre2g > chiffre1d Then
                        calculseulautriangle29triangledroit.chiffre1.Text = chiffre2g
                        calculseulautriangle29triangledroit.chiffre2.Text = chiffre1d
                    Else
                        calculseulautriangle29triangledroit.chiffre1.Text = chiffre1d
                        calculseulautriangle29triangledroit.chiffre2.Text = chiffre2g
                    End If


                    calculseulautriangle29triangledroit.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulautriangle29triangledroit.chiffre1.Text = chiffre2g
                        calculseulautriangle29triangledroit.chiffre2.Text = chiffre1d
                    Else
                        calculseulautriangle29triangledroit.chiffre1.Text = chiffre1d
                        calculseulautriangle29triangledroit.chiffre2.Text = chiffre2g
                    End If


                    calculseulautriangle29triangledroit.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseulautriangle29triangledroit.chiffre1.Text = chiffre2g
                        calculseulautriangle29triangledroit.chiffre2.Text = chiffre1d
                    Else
                        calculseulautriangle29triangledroit.chiffre1.Text = chiffre1d
                        calculseulautriangle29triangledroit.chiffre2.Text = chiffre2g
                    End If


                    calculseulautriangle29triangledroit.signe1.Text = ":"
                End If

                'hautdivision
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseulautriangle29triangledroit.chiffre3.Text = chiffre3d
                        calculseulautriangle29triangledroit.chiffre4.Text = chiffre1g
                        calculseulautriangle29triangledroit.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulautriangle29triangledroit.chiffre3.Text = chiffre3d
                            calculseulautriangle29triangledroit.chiffre4.Text = chiffre1g
                        Else
                            calculseulautriangle29triangledroit.chiffre3.Text = chiffre1g
                            calculseulautriangle29triangledroit.chiffre4.Text = chiffre3d
                        End If

                        calculseulautriangle29triangledroit.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulautriangle29triangledroit.chiffre3.Text = chiffre3d
                            calculseulautriangle29triangledroit.chiffre4.Text = chiffre1g
                        Else
                            calculseulautriangle29triangledroit.chiffre3.Text = chiffre1g
                            calculseulautriangle29triangledroit.chiffre4.Text = chiffre3d
                        End If


                        calculseulautriangle29triangledroit.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseulautriangle29triangledroit.chiffre3.Text = chiffre3d
                            calculseulautriangle29triangledroit.chiffre4.Text = chiffre1g
                        Else
                            calculseulautriangle29triangledroit.chiffre3.Text = chiffre1g
                            calculseulautriangle29triangledroit.chiffre4.Text = chiffre3d
                        End If

                        calculseulautriangle29triangledroit.signe2.Text = ":"
                    End If
                End If
                'haut division bas
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseulautriangle29triangledroit.chiffre5.Text = chiffre4b
                        calculseulautriangle29triangledroit.chiffre6.Text = chiffre1h
                        calculseulautriangle29triangledroit.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseulautriangle29triangledroit.chiffre5.Text = chiffre4b
                            calculseulautriangle29triangledroit.chiffre6.Text = chiffre1h
                        Else
                            calculseulautriangle29triangledroit.chiffre5.Text = chiffre1h
                            calculseulautriangle29triangledroit.chiffre6.Text = chiffre4b
                        End If


                        calculseulautriangle29triangledroit.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulautriangle29triangledroit.chiffre5.Text = chiffre4b
                            calculseulautriangle29triangledroit.chiffre6.Text = chiffre1h
                        Else
                            calculseulautriangle29triangledroit.chiffre5.Text = chiffre1h
                            calculseulautriangle29triangledroit.chiffre6.Text = chiffre4b
                        End If


                        calculseulautriangle29triangledroit.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseulautriangle29triangledroit.chiffre5.Text = chiffre4b
                            calculseulautriangle29triangledroit.chiffre6.Text = chiffre1h
                        Else
                            calculseulautriangle29triangledroit.chiffre5.Text = chiffre1h
                            calculseulautriangle29triangledroit.chiffre6.Text = chiffre4b
                        End If


                        calculseulautriangle29triangledroit.signe3.Text = ":"
                    End If
                End If


                ' Missing rows show "/" and have their result fields disabled, as in the first
                ' pass.
                If trd2 = 0 Then
                    calculseulautriangle29triangledroit.chiffre3.Text = "/"
                    calculseulautriangle29triangledroit.chiffre4.Text = "/"
                    calculseulautriangle29triangledroit.resultat2.Text = "/"
                    calculseulautriangle29triangledroit.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseulautriangle29triangledroit.chiffre5.Text = "/"
                    calculseulautriangle29triangledroit.chiffre6.Text = "/"
                    calculseulautriangle29triangledroit.resultat3.Text = "/"
                    calculseulautriangle29triangledroit.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseulautriangle29triangledroit.total.Text = "/"
                    calculseulautriangle29triangledroit.total.Enabled = False
                End If
                ' The m labels follow the same rule as in the first pass, using this pass's flags.
                If chiffremultiple = 1 Then
                    calculseulautriangle29triangledroit.m1.Text = nombrechiffre & " x"
                    calculseulautriangle29triangledroit.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseulautriangle29triangledroit.m3.Text = nombrechiffre & " x"
                        calculseulautriangle29triangledroit.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseulautriangle29triangledroit.m5.Text = nombrechiffre & " x"
                        calculseulautriangle29triangledroit.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If

        'haut
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            ' The same placed-control and drop-height conditions as before.
                            If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's b side is tested (codes 1 or 4), and its number is
                                ' paired with chiffre1h.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' With the anchor at Top 150, Left 300, the target is Top 203,
                                ' Left 300. A drop at Top 208, Left 295 gives 208 - 150 - 53 = 5
                                ' and -5, both within 10, so it snaps.
                                If triangle29_4.Top - ctrl.Top - 53 <= 10 And triangle29_4.Top - ctrl.Top - 53 >= -10 And triangle29_4.Left - ctrl.Left <= 10 And triangle29_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        triangle29_4.Top = ctrl.Top + 53
                                        triangle29_4.Left = ctrl.Left

                                        triangle29_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Neighbour exactly 30 px to the left, on its d side (codes 3 or 4). It fills
            ' chiffre3d and trd3 for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_4.Left - 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Neighbour exactly 30 px to the right, on its g side (codes 2 or 4). In this pass
            ' trh3 and chiffre4g stand for the right-hand neighbour, not a control above, and they
            ' feed row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle29_4.Left + 30 = ctrl3.Left And triangle29_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' The undo re-enables the piece, which the snap
                                            ' disabled.
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same overlap rule and self-exclusion as in the other passes.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then
                                    triangle29_4.Enabled = True
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    triangle29_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            'apparitiondecalculetresultat
            If trg3 = 1 Then

                ' In this pass's form, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
                ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
                Dim calculseulautriangletrego As New calculseul
                calculseulautriangletrego.Show()
                If operation = 1 Then
                    calculseulautriangletrego.chiffre1.Text = chiffre2b
                    calculseulautriangletrego.chiffre2.Text = chiffre1h
                    calculseulautriangletrego.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first, as in the other passes.
                    If chiffre2b > chiffre1h Then
                        calculseulautriangletrego.chiffre1.Text = chiffre2b
                        calculseulautriangletrego.chiffre2.Text = chiffre1h
                    Else
                        calculseulautriangletrego.chiffre1.Text = chiffre1h
                        calculseulautriangletrego.chiffre2.Text = chiffre2b
                    End If


                    calculseulautriangletrego.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulautriangletrego.chiffre1.Text = chiffre2b
                        calculseulautriangletrego.chiffre2.Text = chiffre1h
                    Else
                        calculseulautriangletrego.chiffre1.Text = chiffre1h
                        calculseulautriangletrego.chiffre2.Text = chiffre2b
                    End If


                    calculseulautriangletrego.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseulautriangletrego.chiffre1.Text = chiffre2b
                        calculseulautriangletrego.chiffre2.Text = chiffre1h
                    Else
                        calculseulautriangletrego.chiffre1.Text = chiffre1h
                        calculseulautriangletrego.chiffre2.Text = chiffre2b
                    End If


                    calculseulautriangletrego.signe1.Text = ":"
                End If

                'hautdivision
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseulautriangletrego.chiffre3.Text = chiffre3d
                        calculseulautriangletrego.chiffre4.Text = chiffre1g
                        calculseulautriangletrego.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulautriangletrego.chiffre3.Text = chiffre3d
                            calculseulautriangletrego.chiffre4.Text = chiffre1g
                        Else
                            calculseulautriangletrego.chiffre3.Text = chiffre1g
                            calculseulautriangletrego.chiffre4.Text = chiffre3d
                        End If


                        calculseulautriangletrego.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulautriangletrego.chiffre3.Text = chiffre3d
                            calculseulautriangletrego.chiffre4.Text = chiffre1g
                        Else
                            calculseulautriangletrego.chiffre3.Text = chiffre1g
                            calculseulautriangletrego.chiffre4.Text = chiffre3d
                        End If


                        calculseulautriangletrego.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseulautriangletrego.chiffre3.Text = chiffre3d
                            calculseulautriangletrego.chiffre4.Text = chiffre1g
                        Else
                            calculseulautriangletrego.chiffre3.Text = chiffre1g
                            calculseulautriangletrego.chiffre4.Text = chiffre3d
                        End If


                        calculseulautriangletrego.signe2.Text = ":"
                    End If
                End If
                'haut division bas
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseulautriangletrego.chiffre5.Text = chiffre4g
                        calculseulautriangletrego.chiffre6.Text = chiffre1d
                        calculseulautriangletrego.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseulautriangletrego.chiffre5.Text = chiffre4g
                            calculseulautriangletrego.chiffre6.Text = chiffre1d
                        Else
                            calculseulautriangletrego.chiffre5.Text = chiffre1d
                            calculseulautriangletrego.chiffre6.Text = chiffre4g
                        End If


                        calculseulautriangletrego.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulautriangletrego.chiffre5.Text = chiffre4g
                            calculseulautriangletrego.chiffre6.Text = chiffre1d
                        Else
                            calculseulautriangletrego.chiffre5.Text = chiffre1d
                            calculseulautriangletrego.chiffre6.Text = chiffre4g
                        End If


                        calculseulautriangletrego.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseulautriangletrego.chiffre5.Text = chiffre4g
                            calculseulautriangletrego.chiffre6.Text = chiffre1d
                        Else
                            calculseulautriangletrego.chiffre5.Text = chiffre1d
                            calculseulautriangletrego.chiffre6.Text = chiffre4g
                        End If


                        calculseulautriangletrego.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and disabled, as in the other passes.
                If trd3 = 0 Then
                    calculseulautriangletrego.chiffre3.Text = "/"
                    calculseulautriangletrego.chiffre4.Text = "/"
                    calculseulautriangletrego.resultat2.Text = "/"
                    calculseulautriangletrego.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseulautriangletrego.chiffre5.Text = "/"
                    calculseulautriangletrego.chiffre6.Text = "/"
                    calculseulautriangletrego.resultat3.Text = "/"
                    calculseulautriangletrego.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseulautriangletrego.total.Text = "/"
                    calculseulautriangletrego.total.Enabled = False
                End If
                ' The m labels follow the same rule as before, using trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseulautriangletrego.m1.Text = nombrechiffre & " x"
                    calculseulautriangletrego.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseulautriangletrego.m3.Text = nombrechiffre & " x"
                        calculseulautriangletrego.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseulautriangletrego.m5.Text = nombrechiffre & " x"
                        calculseulautriangletrego.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If
        ' No pass snapped, either because no disabled anchor was within 10 px or because the drop
        ' was below the socle1 limit, so the piece returns to triangle29_1's position. Enabled
        ' needs no change, since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_4.Top = triangle29_1.Top
            triangle29_4.Left = triangle29_1.Left

        End If

        ' Reached only after a snap that no rejection or overlap undid, since those paths exit
        ' earlier. The passes exclude each other, so at most one flag is 1 and the counter rises
        ' by exactly one per accepted placement.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
