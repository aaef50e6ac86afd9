' Handles the release of one draggable triangle piece, triangle59_4, on a board of pieces held in
' Panel1. The piece is tested against the pieces already placed, in three orientations in turn. It
' snaps into place when it lands within 10 pixels of a matching slot, and its other two possible
' neighbours and any piece already in that spot are then checked. Colour codes and edge numbers
' come from the helpers couleur_triangle and chiffrage, which share data with this code only
' through form-level fields (couleur1, couleur, chiffre, chiffreg, chiffred, chiffreb), so each
' field must be set before the matching call. A refused placement sends the piece back to the
' position of triangle59_1, while an accepted one opens a calculseul window with up to three
' arithmetic pairs and increments the on-screen counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Three placement attempts run in a fixed order. The first puts the piece to the right of a
    ''' fixed anchor (trg1). Only if that fails does the second put it to the left of one (trg2),
    ''' and only if both fail does the third put it below one (trg3). Each later attempt is guarded
    ''' by the earlier flags, so at most one attempt can snap the piece and at most one calculseul
    ''' window opens per release. Every Exit Sub in the body skips both the window and the counter
    ''' update at the end.
    ''' </summary>
    Private Sub triangle59_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_4.MouseUpEvent
        ' There is one window variable per orientation: calcul for the trg1 case, calculdroite for
        ' trg2 and calculhaut for trg3. Each is created only inside its own guarded block, so on
        ' any given release the other two stay Nothing.
        Dim calcul As calculseul
        Dim calculdroite As calculseul
        Dim calculhaut As calculseul
        ' Button codes follow the ActiveX convention: 2 is the right button and 1 is the left. A
        ' right-click swaps this piece for triangle59_5 and brings that one to the front. The checks
        ' below do not run for triangle59_4.
        If e.button = 2 Then
            triangle59_4.Visible = False
            triangle59_5.Visible = True
            triangle59_5.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then
            ' Only the left button clears the drag state here. A release with any other button
            ' code except 2 still goes on to the placement checks below, and _mouseDown is left as
            ' it was.
            _mouseDown = False

        End If

        '---pour tout proposer---
        trg1 = 0 : trd1 = 0 : trh1 = 0
        ' All nine flags start at 0 on every release. trgN records which orientation snapped, and
        ' trdN and trhN record whether the second and third neighbour edges were found for that
        ' orientation. They decide which rows of the calculseul window get numbers and which get
        ' "/" placeholders, so values left over from an earlier release would show rows for
        ' neighbours that are not there.
        trg2 = 0 : trd2 = 0 : trh2 = 0
        ' The piece's own edge numbers are set just below: chiffre1g is 3, chiffre1d is 1 and
        ' chiffre1h is 9. Each exercise row pairs one of them with the number chiffrage reads from
        ' the touching edge of a neighbour. For example, chiffre1g goes with the d-number of a
        ' piece sitting 30 pixels to the left.
        trg3 = 0 : trd3 = 0 : trh3 = 0
        '---position---
        chiffre1g = 3 : chiffre1d = 1 : chiffre1h = 9
        '---cadre triangle gauche---
        For a = 1 To 61 Step 1
            ' Only names ending in an odd index (_1, _3, _5) can be anchors here. For each of the
            ' 183 names, the whole Panel1 control list is walked to find the control with that
            ' name, and a name with no control is simply skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be fixed, since Enabled False marks a placed
                        ' piece in this code. The dropped piece must also sit above the base
                        ' strip: with socle1.Top at 500 and triangle1_1.Height at 53, a piece
                        ' whose Top is 447 or more is ignored by every anchor.
                        If ctrl.Enabled = False And Me.triangle59_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so for
                            ' triangle59_3 the key becomes "coul59_3d". couleur_triangle works
                            ' from couleur1 and couleur is tested after the call, so this
                            ' assignment must come first. The lookup runs for every fixed anchor,
                            ' before the distance test.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Tolerance test against the slot 30 pixels to the right of the
                            ' anchor, inclusive on both sides. With the anchor at Left 200, Top
                            ' 100, a drop at Left 236, Top 93 gives 6 and -7, both within ±10, so
                            ' it qualifies; Left 241 gives 11 and does not.
                            If Me.triangle59_4.Top - ctrl.Top <= 10 And Me.triangle59_4.Top - ctrl.Top >= -10 And Me.triangle59_4.Left - (ctrl.Left + 30) <= 10 And Me.triangle59_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 and 4 allow a neighbour on this side of the
                                ' anchor. A close drop on an anchor with any other code is refused
                                ' outright, even if an anchor later in the scan would have
                                ' accepted it.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the key from chiffre and leaves the anchor's
                                    ' d-edge number in chiffred. It is copied into chiffre2d at
                                    ' once because the same shared fields serve every later
                                    ' chiffrage call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot coordinates is what lets the
                                    ' neighbour and overlap checks further down use exact equality
                                    ' instead of a tolerance.
                                    Me.triangle59_4.Top = ctrl.Top
                                    Me.triangle59_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state these
                                    ' scans use to recognise fixed pieces, so later releases of
                                    ' other pieces can anchor on it.
                                    triangle59_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a refused drop, the piece goes back to the position of
                                    ' triangle59_1 and the handler ends, so no window opens and
                                    ' the counter stays unchanged.
                                    Me.triangle59_4.Top = Me.triangle59_1.Top
                                    Me.triangle59_4.Left = Me.triangle59_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '------------------------------------------------------------------------------------------------------
        If trg1 = 1 Then
            '---cadre triangle droit---
            For c = 1 To 61 Step 1
                ' Second edge: a fixed piece exactly 30 pixels to the right at the same Top. Exact
                ' equality works only because the piece was snapped above, and this scan runs only
                ' after a successful trg1 snap.
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If Me.triangle59_4.Left + 30 = ctrl2.Left And Me.triangle59_4.Top = ctrl2.Top Then
                                    ' Any colour code from 1 to 4 is accepted for this edge. The
                                    ' neighbour's g-number is kept in chiffre3g and later paired
                                    ' with chiffre1d.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap: the piece
                                        ' returns to triangle59_1's position and is re-enabled,
                                        ' reversing the Enabled False set during the snap, so it
                                        ' can be dragged again.
                                        Me.triangle59_4.Top = Me.triangle59_1.Top
                                        Me.triangle59_4.Left = Me.triangle59_1.Left

                                        triangle59_4.Enabled = True


                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '---cadre triangle haut---
        If trg1 = 1 Then
            ' Third edge: a fixed piece exactly 53 pixels higher at the same Left. Its b-number
            ' goes to chiffre4b and is paired with chiffre1h.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If Me.triangle59_4.Top - 53 = ctrl3.Top And Me.triangle59_4.Left = ctrl3.Left Then
                                    ' Only codes 2 and 4 accept an upper neighbour. Any other code
                                    ' undoes the snap in the same way as a mismatched side
                                    ' neighbour.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        Me.triangle59_4.Top = Me.triangle59_1.Top
                                        Me.triangle59_4.Left = Me.triangle59_1.Left

                                        triangle59_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '--verification cases vides---
        For h = 1 To 61 Step 1
            ' Overlap check over even-indexed names (_2, _4, _6). A fixed piece at exactly the
            ' same Top and Left means the slot is already taken, so the piece is sent back and
            ' re-enabled. triangle59_4 is itself an even-indexed name and is disabled after a
            ' snap, which is why its own name is excluded; without that test every successful snap
            ' would reject itself. This check runs whether or not trg1 snapped.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If Me.triangle59_4.Top = ctrl4.Top And Me.triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                triangle59_4.Enabled = True
                                Me.triangle59_4.Top = Me.triangle59_1.Top
                                Me.triangle59_4.Left = Me.triangle59_1.Left
                                triangle59_4.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise window for the trg1 case. Row 1 always pairs the anchor's d-number
        ' (chiffre2d) with chiffre1g. Row 2 pairs chiffre3g with chiffre1d and row 3 pairs
        ' chiffre4b with chiffre1h, each only if that neighbour was found.
        If trg1 = 1 Then
            calcul = New calculseul
            ' Show is modeless, so it returns immediately and the fields below are filled while
            ' the window is already visible.
            calcul.Show()
            ' operation selects the arithmetic for all three rows: 1 for "+", 2 for "-", 3 for "x"
            ' and 4 for ":". No branch handles any other value, so the row is then left as the new
            ' window holds it.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference shown is never
                ' negative. With chiffre2d at 5 and chiffre1g at 3 the row reads 5 - 3; with
                ' chiffre2d at 2 it reads 3 - 2. Equal values take the Else branch, which shows
                ' the same figures.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2; for example 0.7 gives 2.4 and then 2. Because Randomize is called just
                ' before, each multiplication row draws its own operand order.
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
                ' Division uses the same larger-first rule as subtraction. It only orders the
                ' operands and does not make the quotient a whole number.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the second neighbour was found, and the same four
            ' operation rules apply to chiffre3g and chiffre1d.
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
            ' Row 3 likewise needs trh1 and pairs chiffre4b with chiffre1h under the same rules.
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
            ' A missing neighbour gets "/" in both operand fields and in the result field, and
            ' that result field is also disabled so nothing can be entered there.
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
            ' With neither extra neighbour found, only row 1 remains, and the total field is set
            ' to "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its pair of m-labels. Rows for missing neighbours keep their "/" layout and get no
            ' prefix.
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

        '******************************************************************************************************

        '--------triangle gauche-----------------
        If trg1 = 0 Then
            ' Second orientation, tried only when trg1 found no slot: the piece goes 30 pixels to
            ' the left of a fixed anchor. Here the anchor's g-edge is read, and any colour code
            ' from 1 to 4 is accepted.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle59_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This uses the same ±10 pixel window as before, but centred on
                                ' ctrl.Left - 30. With the anchor at Left 200, a drop at Left 163
                                ' gives -7 and qualifies, and the piece then snaps to Left 170.
                                If Me.triangle59_4.Top - ctrl.Top <= 10 And Me.triangle59_4.Top - ctrl.Top >= -10 And Me.triangle59_4.Left - (ctrl.Left - 30) <= 10 And Me.triangle59_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle59_4.Top = ctrl.Top
                                        Me.triangle59_4.Left = ctrl.Left - 30
                                        triangle59_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this orientation; nothing in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        Me.triangle59_4.Top = Me.triangle59_1.Top
                                        Me.triangle59_4.Left = Me.triangle59_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '------------triangle droit-----------------------
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Despite its heading, this test looks for a fixed piece 30
                                    ' pixels to the left of the snapped piece, on the side away
                                    ' from the anchor. Its d-number is accepted only with codes 3
                                    ' or 4 and lands in chiffre3d.
                                    If Me.triangle59_4.Left - 30 = ctrl2.Left And Me.triangle59_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            Me.triangle59_4.Top = Me.triangle59_1.Top
                                            Me.triangle59_4.Left = Me.triangle59_1.Left

                                            triangle59_4.Enabled = True


                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '-------------------------triangle haut-------------------------
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' Same upper-neighbour test as in the first orientation,
                                    ' writing the shared chiffre4b and the flag trh2.
                                    If Me.triangle59_4.Top - 53 = ctrl3.Top And Me.triangle59_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            Me.triangle59_4.Top = Me.triangle59_1.Top
                                            Me.triangle59_4.Left = Me.triangle59_1.Left

                                            triangle59_4.Enabled = True


                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '--verification cases vides---
            For h = 1 To 61 Step 1
                ' The overlap check is repeated for this orientation, with the same
                ' self-exclusion. It runs before the window is built, so an occupied slot never
                ' produces an exercise.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle59_4.Top = ctrl4.Top And Me.triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                    triangle59_4.Enabled = True
                                    Me.triangle59_4.Top = Me.triangle59_1.Top
                                    Me.triangle59_4.Left = Me.triangle59_1.Left

                                    triangle59_4.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the trg2 case. The anchor lies to the right, so its g-number chiffre2g is
            ' paired with the piece's chiffre1d. The left neighbour's chiffre3d goes with
            ' chiffre1g, and the upper neighbour's chiffre4b goes with chiffre1h.
            If trg2 = 1 Then
                calculdroite = New calculseul
                calculdroite.Show()
                If operation = 1 Then
                    calculdroite.chiffre1.Text = chiffre2g
                    calculdroite.chiffre2.Text = chiffre1d
                    calculdroite.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculdroite.chiffre3.Text = chiffre3d
                        calculdroite.chiffre4.Text = chiffre1g
                        calculdroite.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdroite.chiffre5.Text = chiffre4b
                        calculdroite.chiffre6.Text = chiffre1h
                        calculdroite.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = ":"
                    End If
                End If
                ' The placeholder, total and multiplier handling below follows the same rules as
                ' the trg1 window, driven here by trd2 and trh2.
                If trd2 = 0 Then
                    calculdroite.chiffre3.Text = "/"
                    calculdroite.chiffre4.Text = "/"
                    calculdroite.resultat2.Text = "/"
                    calculdroite.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculdroite.chiffre5.Text = "/"
                    calculdroite.chiffre6.Text = "/"
                    calculdroite.resultat3.Text = "/"
                    calculdroite.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculdroite.total.Text = "/"
                    calculdroite.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calculdroite.m1.Text = nombrechiffre & " x"
                    calculdroite.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdroite.m3.Text = nombrechiffre & " x"
                        calculdroite.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculdroite.m5.Text = nombrechiffre & " x"
                        calculdroite.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '********************************************************************************************
        '****************change calculsymetrique**************
        '-------------------triangle bas-------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Third orientation, tried only when neither side snap worked: the piece is placed 53
            ' pixels below a fixed anchor whose b-edge carries colour code 2 or 4.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle59_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Tolerance around the slot below the anchor. With the anchor at
                                ' Top 100, Left 200, a drop at Top 158, Left 195 gives 158 - 100 -
                                ' 53 = 5 and -5, both within ±10, so the piece snaps to Top 153,
                                ' Left 200.
                                If Me.triangle59_4.Top - ctrl.Top - 53 <= 10 And Me.triangle59_4.Top - ctrl.Top - 53 >= -10 And Me.triangle59_4.Left - ctrl.Left <= 10 And Me.triangle59_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        Me.triangle59_4.Top = ctrl.Top + 53
                                        Me.triangle59_4.Left = ctrl.Left
                                        triangle59_4.Enabled = False

                                        trg3 = 1

                                    Else
                                        Me.triangle59_4.Top = Me.triangle59_1.Top
                                        Me.triangle59_4.Left = Me.triangle59_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------triangle droit--------------------------

            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Neighbour 30 pixels to the left of the lower position, read
                                    ' from its d-edge. It is accepted only with codes 3 or 4,
                                    ' stored in chiffre3d and flagged by trd3.
                                    If Me.triangle59_4.Left - 30 = ctrl2.Left And Me.triangle59_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle59_4.Top = Me.triangle59_1.Top
                                            Me.triangle59_4.Left = Me.triangle59_1.Left

                                            triangle59_4.Enabled = True


                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '-----------triangle gauche------------------
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Neighbour 30 pixels to the right, read from its g-edge and
                                    ' accepted with any code from 1 to 4. It is stored in
                                    ' chiffre4g and flagged by trh3, so in this orientation trh3
                                    ' marks the right-hand edge rather than an upper one.
                                    If Me.triangle59_4.Left + 30 = ctrl3.Left And Me.triangle59_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            Me.triangle59_4.Top = Me.triangle59_1.Top
                                            Me.triangle59_4.Left = Me.triangle59_1.Left

                                            triangle59_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '--verification cases vides---
            For h = 1 To 61 Step 1
                ' Same occupied-slot check as in the other two orientations, again placed before
                ' the window is created.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle59_4.Top = ctrl4.Top And Me.triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                    triangle59_4.Enabled = True
                                    Me.triangle59_4.Top = Me.triangle59_1.Top
                                    Me.triangle59_4.Left = Me.triangle59_1.Left

                                    triangle59_4.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the trg3 case. The anchor's chiffre2b pairs with chiffre1h, the left
            ' neighbour's chiffre3d with chiffre1g, and the right neighbour's chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                calculhaut = New calculseul
                calculhaut.Show()
                If operation = 1 Then
                    calculhaut.chiffre1.Text = chiffre2b
                    calculhaut.chiffre2.Text = chiffre1h
                    calculhaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre3.Text = chiffre3d
                        calculhaut.chiffre4.Text = chiffre1g
                        calculhaut.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre5.Text = chiffre4g
                        calculhaut.chiffre6.Text = chiffre1d
                        calculhaut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = ":"
                    End If
                End If
                ' Rows 2 and 3 here stand for the left and right neighbours, and they get the same
                ' "/" placeholders and disabled result fields when those neighbours are absent.
                If trd3 = 0 Then
                    calculhaut.chiffre3.Text = "/"
                    calculhaut.chiffre4.Text = "/"
                    calculhaut.resultat2.Text = "/"
                    calculhaut.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculhaut.chiffre5.Text = "/"
                    calculhaut.chiffre6.Text = "/"
                    calculhaut.resultat3.Text = "/"
                    calculhaut.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculhaut.total.Text = "/"
                    calculhaut.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculhaut.m1.Text = nombrechiffre & " x"
                    calculhaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculhaut.m3.Text = nombrechiffre & " x"
                        calculhaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculhaut.m5.Text = nombrechiffre & " x"
                        calculhaut.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '-----------------------------------------------------
        '*************************************************
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No orientation snapped, so the piece returns to triangle59_1's position. Its Enabled
            ' state is left alone, since only a snap disables it and every snap sets one of the
            ' three flags.
            Me.triangle59_4.Top = Me.triangle59_1.Top
            Me.triangle59_4.Left = Me.triangle59_1.Left

        End If

        ' A flag can still be set here only after a fully accepted placement, because every
        ' refusal leaves through Exit Sub. compteurtriangle is form-level state, and its running
        ' total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
