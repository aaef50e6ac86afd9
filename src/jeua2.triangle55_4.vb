' Decides, when a dragged triangle piece is released, whether it snaps beside a piece already
' placed on Panel1 and, if it does, builds an arithmetic exercise from the numbers on the touching
' sides. The release handler tries three placements in a fixed order: to the right of a placed
' piece, to the left of one, then below one. After a snap it looks for further placed neighbours
' on the piece's other sides. Colours and numbers are obtained by setting couleur1 or chiffre,
' calling couleur_triangle or chiffrage, then reading couleur or chiffred, chiffreg or chiffreb. A
' snapped piece is disabled, checked for overlap and counted in compteurtriangle; a refused drop
' sends it back to where triangle55_1 sits.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over triangle55_4; sender is never read, only e.button and the
    ''' positions of controls on the form.
    ''' </summary>
    Private Sub triangle55_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_4.MouseUpEvent
        ' A right click hides this piece and shows triangle55_5 in front. The rest of the handler
        ' does not run for triangle55_4 afterwards.
        If e.button = vbRightButton Then
            triangle55_4.Visible = False
            triangle55_5.Visible = True
            triangle55_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release of any other non-right button leaves it
        ' as it was but still runs all the snap logic below.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release so that results from an earlier drop cannot
        ' leak in. trg1, trg2 and trg3 mark which placement snapped; the trd and trh flags mark
        ' whether a second and a third neighbour were found for it. The chiffre2 to chiffre4
        ' fields are not cleared, so they only mean something where the matching flag is 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's own sides. Each is paired in the exercise with a
        ' neighbour's touching side: chiffre1g with a neighbour's d side, chiffre1d with a
        ' neighbour's g side, chiffre1h with a neighbour's b side.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 5
        ' First placement: this piece sits directly to the right of a placed piece. The loops
        ' build every name from triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only, 183
        ' names, and look each one up among Panel1's controls; a name with no matching control is
        ' simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces act as anchors, which is the state a snap leaves a
                        ' piece in, as below. The drop must also be at least one piece height
                        ' above socle1's top, so a piece released on or just above the base never
                        ' snaps.
                        If ctrl.Enabled = False And triangle55_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the "triangle" prefix: for triangle12_3
                            ' it yields 12_3, so couleur1 becomes coul12_3d, naming that piece's d
                            ' side. couleur1 has to be set before couleur_triangle is called, and
                            ' couleur is tested only after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance of 10 pixels each way around the spot 30 pixels right of
                            ' the anchor. Example: anchor at Left 100, Top 200; a drop at Left
                            ' 135, Top 195 gives 135 - 130 = 5 and 195 - 200 = -5, both in range,
                            ' so the piece snaps to Left 130, Top 200.
                            If triangle55_4.Top - ctrl.Top <= 10 And triangle55_4.Top - ctrl.Top >= -10 And triangle55_4.Left - (ctrl.Left + 30) <= 10 And triangle55_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts only colour codes 3 and 4. Any other code
                                ' refuses the drop outright: the piece jumps back to
                                ' triangle55_1's spot and the handler ends without trying the
                                ' other placements or opening a form.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre is set to the same side key, and after chiffrage the
                                    ' number is read from chiffred for a d side; g and b sides
                                    ' below read chiffreg and chiffreb instead.
                                    chiffre2d = chiffred
                                    ' Aligning the piece exactly on the anchor lets the neighbour
                                    ' scans that follow compare positions with plain equality
                                    ' instead of a tolerance.
                                    triangle55_4.Top = ctrl.Top
                                    triangle55_4.Left = ctrl.Left + 30
                                    ' A disabled piece counts as placed: later releases of other
                                    ' pieces use it as an anchor, and the overlap guard tests it.
                                    triangle55_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle55_4.Top = triangle55_1.Top
                                    triangle55_4.Left = triangle55_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped right of an anchor, look for a placed piece exactly 30 pixels
        ' further right on the same row; its g side touches this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact comparison, no slack. Example: piece snapped at Left 130
                                ' matches a placed piece at Left 160 with the same Top.
                                If triangle55_4.Left + 30 = ctrl2.Left And triangle55_4.Top = ctrl2.Top Then
                                    ' A g side accepts codes 1 to 4. On any other code the drop is
                                    ' undone, the piece is re-enabled so it can be dragged again,
                                    ' and the handler exits before any form is shown.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g number is kept in chiffre3g for the
                                        ' second row of the exercise, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle55_4.Top = triangle55_1.Top
                                        triangle55_4.Left = triangle55_1.Left
                                        triangle55_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third side: a placed piece exactly 53 pixels higher at the same Left, whose b side
        ' touches this piece's h side. 53 is the row height used for every vertical offset in this
        ' handler.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a piece snapped at Top 253 matches a placed piece at
                                ' Top 200 with the same Left.
                                If triangle55_4.Top - 53 = ctrl3.Top And triangle55_4.Left = ctrl3.Left Then
                                    ' A b side accepts only codes 2 and 4; any other code is
                                    ' refused with the same undo, re-enable and exit.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle55_4.Top = triangle55_1.Top
                                        triangle55_4.Left = triangle55_1.Left
                                        triangle55_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: a disabled piece with an even suffix 2, 4 or 6 at exactly the same Top
        ' and Left means the slot is taken, so the snap is undone. The name test skips
        ' triangle55_4 itself, because its suffix is even and it has just been disabled at that
        ' very spot.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And ctrl4.Name <> "triangle55_4" Then
                                triangle55_4.Enabled = True
                                triangle55_4.Top = triangle55_1.Top
                                triangle55_4.Left = triangle55_1.Left
                                triangle55_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is created only after every refusal path has had its chance to exit, so a
        ' refused drop never opens one.
        If trg1 = 1 Then
            ' A new calculseul form is shown for each successful snap; it lives only in this local
            ' variable while its fields are filled.
            Dim calculseul1b As New calculseul
            calculseul1b.Show()
            ' operation selects the exercise: 1 shows "+", 2 "-", 3 "x", 4 ":". Any other value
            ' leaves the first row's numbers and sign untouched.
            If operation = 1 Then
                calculseul1b.chiffre1.Text = chiffre2d
                calculseul1b.chiffre2.Text = chiffre1g
                calculseul1b.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number is written first so the answer is never
                ' negative. Example: the neighbour's d number 3 against chiffre1g = 8 gives 3 > 8
                ' false, so the row reads 8 - 3. Equal numbers take the Else branch, which shows
                ' the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1b.chiffre1.Text = chiffre2d
                    calculseul1b.chiffre2.Text = chiffre1g
                Else
                    calculseul1b.chiffre1.Text = chiffre1g
                    calculseul1b.chiffre2.Text = chiffre2d
                End If
                calculseul1b.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2; for example 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1b.chiffre1.Text = chiffre2d
                    calculseul1b.chiffre2.Text = chiffre1g
                Else
                    calculseul1b.chiffre1.Text = chiffre1g
                    calculseul1b.chiffre2.Text = chiffre2d
                End If
                calculseul1b.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division writes the larger number first, exactly as subtraction does.
                If chiffre2d > chiffre1g Then
                    calculseul1b.chiffre1.Text = chiffre2d
                    calculseul1b.chiffre2.Text = chiffre1g
                Else
                    calculseul1b.chiffre1.Text = chiffre1g
                    calculseul1b.chiffre2.Text = chiffre2d
                End If
                calculseul1b.signe1.Text = ":"
            End If
            ' Second row, written only when the right-hand neighbour was found: its g number
            ' against chiffre1d = 1, with the same ordering per operation as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1b.chiffre3.Text = chiffre3g
                    calculseul1b.chiffre4.Text = chiffre1d
                    calculseul1b.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1b.chiffre3.Text = chiffre3g
                        calculseul1b.chiffre4.Text = chiffre1d
                    Else
                        calculseul1b.chiffre3.Text = chiffre1d
                        calculseul1b.chiffre4.Text = chiffre3g
                    End If
                    calculseul1b.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so two multiplication rows in one form
                    ' can be ordered differently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1b.chiffre3.Text = chiffre3g
                        calculseul1b.chiffre4.Text = chiffre1d
                    Else
                        calculseul1b.chiffre3.Text = chiffre1d
                        calculseul1b.chiffre4.Text = chiffre3g
                    End If
                    calculseul1b.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1b.chiffre3.Text = chiffre3g
                        calculseul1b.chiffre4.Text = chiffre1d
                    Else
                        calculseul1b.chiffre3.Text = chiffre1d
                        calculseul1b.chiffre4.Text = chiffre3g
                    End If
                    calculseul1b.signe2.Text = ":"
                End If
            End If
            ' Third row, only when a piece above was found: its b number against chiffre1h = 5,
            ' under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1b.chiffre5.Text = chiffre4b
                    calculseul1b.chiffre6.Text = chiffre1h
                    calculseul1b.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1b.chiffre5.Text = chiffre4b
                        calculseul1b.chiffre6.Text = chiffre1h
                    Else
                        calculseul1b.chiffre5.Text = chiffre1h
                        calculseul1b.chiffre6.Text = chiffre4b
                    End If
                    calculseul1b.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1b.chiffre5.Text = chiffre4b
                        calculseul1b.chiffre6.Text = chiffre1h
                    Else
                        calculseul1b.chiffre5.Text = chiffre1h
                        calculseul1b.chiffre6.Text = chiffre4b
                    End If
                    calculseul1b.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1b.chiffre5.Text = chiffre4b
                        calculseul1b.chiffre6.Text = chiffre1h
                    Else
                        calculseul1b.chiffre5.Text = chiffre1h
                        calculseul1b.chiffre6.Text = chiffre4b
                    End If
                    calculseul1b.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour blanks its row with "/" and disables the result box, so the form
            ' offers no exercise there.
            If trd1 = 0 Then
                calculseul1b.chiffre3.Text = "/"
                calculseul1b.chiffre4.Text = "/"
                calculseul1b.resultat2.Text = "/"
                calculseul1b.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1b.chiffre5.Text = "/"
                calculseul1b.chiffre6.Text = "/"
                calculseul1b.resultat3.Text = "/"
                calculseul1b.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving the single
            ' first exercise; with at least one extra row it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1b.total.Text = "/"
                calculseul1b.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand is labelled with nombrechiffre
            ' followed by " x", so for nombrechiffre 3 the label reads "3 x". The first row is
            ' always labelled; the other two only when their neighbour exists.
            If chiffremultiple = 1 Then
                calculseul1b.m1.Text = nombrechiffre & " x"
                calculseul1b.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1b.m3.Text = nombrechiffre & " x"
                    calculseul1b.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1b.m5.Text = nombrechiffre & " x"
                    calculseul1b.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement, tried only when the first did not snap: this piece sits directly to
        ' the left of a placed piece, its d side against that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel slack, now around the spot 30 pixels left of
                                ' the anchor. Example: anchor at Left 200, Top 100; a drop at Left
                                ' 165, Top 104 gives 165 - 170 = -5 and 4, so the piece snaps to
                                ' Left 170, Top 100.
                                If triangle55_4.Top - ctrl.Top <= 10 And triangle55_4.Top - ctrl.Top >= -10 And triangle55_4.Left - (ctrl.Left - 30) <= 10 And triangle55_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g side accepts codes 1 to 4; another code sends the piece
                                    ' back and exits without trying the third placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_4.Top = ctrl.Top
                                        triangle55_4.Left = ctrl.Left - 30
                                        triangle55_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-hand snap; this
                                        ' handler never reads or clears it.
                                        gauche = 1
                                    Else
                                        triangle55_4.Top = triangle55_1.Top
                                        triangle55_4.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a placed piece exactly 30 pixels further left on the row; its d side
            ' touches this piece's g side and is later paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle55_4.Left - 30 = ctrl2.Left And triangle55_4.Top = ctrl2.Top Then
                                        ' A d side again accepts only codes 3 and 4, with the
                                        ' usual undo, re-enable and exit otherwise.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_4.Top = triangle55_1.Top
                                            triangle55_4.Left = triangle55_1.Left
                                            triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Above-neighbour check, the same as in the first placement; it fills chiffre4b for
            ' pairing with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle55_4.Top - 53 = ctrl3.Top And triangle55_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle55_4.Top = triangle55_1.Top
                                            triangle55_4.Left = triangle55_1.Left
                                            triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard again, since the piece now sits at a different spot than in the first
            ' placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And ctrl4.Name <> "triangle55_4" Then
                                    triangle55_4.Enabled = True
                                    triangle55_4.Top = triangle55_1.Top
                                    triangle55_4.Left = triangle55_1.Left
                                    triangle55_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the left-hand snap: row one pairs the anchor's g number with chiffre1d = 1,
            ' row two the left neighbour's d number with chiffre1g = 8, row three the b number of
            ' the piece above with chiffre1h = 5.
            If trg2 = 1 Then
                Dim calculseul1c As New calculseul
                calculseul1c.Show()
                ' Ordering per operation matches the first form. Example for operation 2: an
                ' anchor g number of 4 against chiffre1d = 1 gives 4 > 1, so the row reads 4 - 1.
                If operation = 1 Then
                    calculseul1c.chiffre1.Text = chiffre2g
                    calculseul1c.chiffre2.Text = chiffre1d
                    calculseul1c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1c.chiffre1.Text = chiffre2g
                        calculseul1c.chiffre2.Text = chiffre1d
                    Else
                        calculseul1c.chiffre1.Text = chiffre1d
                        calculseul1c.chiffre2.Text = chiffre2g
                    End If
                    calculseul1c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1c.chiffre1.Text = chiffre2g
                        calculseul1c.chiffre2.Text = chiffre1d
                    Else
                        calculseul1c.chiffre1.Text = chiffre1d
                        calculseul1c.chiffre2.Text = chiffre2g
                    End If
                    calculseul1c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1c.chiffre1.Text = chiffre2g
                        calculseul1c.chiffre2.Text = chiffre1d
                    Else
                        calculseul1c.chiffre1.Text = chiffre1d
                        calculseul1c.chiffre2.Text = chiffre2g
                    End If
                    calculseul1c.signe1.Text = ":"
                End If
                ' Second row only when the left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1c.chiffre3.Text = chiffre3d
                        calculseul1c.chiffre4.Text = chiffre1g
                        calculseul1c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1c.chiffre3.Text = chiffre3d
                            calculseul1c.chiffre4.Text = chiffre1g
                        Else
                            calculseul1c.chiffre3.Text = chiffre1g
                            calculseul1c.chiffre4.Text = chiffre3d
                        End If
                        calculseul1c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1c.chiffre3.Text = chiffre3d
                            calculseul1c.chiffre4.Text = chiffre1g
                        Else
                            calculseul1c.chiffre3.Text = chiffre1g
                            calculseul1c.chiffre4.Text = chiffre3d
                        End If
                        calculseul1c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1c.chiffre3.Text = chiffre3d
                            calculseul1c.chiffre4.Text = chiffre1g
                        Else
                            calculseul1c.chiffre3.Text = chiffre1g
                            calculseul1c.chiffre4.Text = chiffre3d
                        End If
                        calculseul1c.signe2.Text = ":"
                    End If
                End If
                ' Third row only when a piece above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1c.chiffre5.Text = chiffre4b
                        calculseul1c.chiffre6.Text = chiffre1h
                        calculseul1c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1c.chiffre5.Text = chiffre4b
                            calculseul1c.chiffre6.Text = chiffre1h
                        Else
                            calculseul1c.chiffre5.Text = chiffre1h
                            calculseul1c.chiffre6.Text = chiffre4b
                        End If
                        calculseul1c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1c.chiffre5.Text = chiffre4b
                            calculseul1c.chiffre6.Text = chiffre1h
                        Else
                            calculseul1c.chiffre5.Text = chiffre1h
                            calculseul1c.chiffre6.Text = chiffre4b
                        End If
                        calculseul1c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1c.chiffre5.Text = chiffre4b
                            calculseul1c.chiffre6.Text = chiffre1h
                        Else
                            calculseul1c.chiffre5.Text = chiffre1h
                            calculseul1c.chiffre6.Text = chiffre4b
                        End If
                        calculseul1c.signe3.Text = ":"
                    End If
                End If
                ' Rows with no neighbour are blanked and disabled as in the first form; the total
                ' is disabled only when both are missing.
                If trd2 = 0 Then
                    calculseul1c.chiffre3.Text = "/"
                    calculseul1c.chiffre4.Text = "/"
                    calculseul1c.resultat2.Text = "/"
                    calculseul1c.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1c.chiffre5.Text = "/"
                    calculseul1c.chiffre6.Text = "/"
                    calculseul1c.resultat3.Text = "/"
                    calculseul1c.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1c.total.Text = "/"
                    calculseul1c.total.Enabled = False
                End If
                ' Operand labels follow the same rule as in the first form.
                If chiffremultiple = 1 Then
                    calculseul1c.m1.Text = nombrechiffre & " x"
                    calculseul1c.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1c.m3.Text = nombrechiffre & " x"
                        calculseul1c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1c.m5.Text = nombrechiffre & " x"
                        calculseul1c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, tried only when neither side snap happened: this piece sits one row
        ' below a placed piece, its h side under that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the anchor with 10 pixels of slack
                                ' each way. Example: anchor at Top 100, Left 60; a drop at Top
                                ' 160, Left 55 gives 160 - 100 - 53 = 7 and 55 - 60 = -5, so the
                                ' piece snaps to Top 153, Left 60.
                                If triangle55_4.Top - ctrl.Top - 53 <= 10 And triangle55_4.Top - ctrl.Top - 53 >= -10 And triangle55_4.Left - ctrl.Left <= 10 And triangle55_4.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts only codes 2 and 4; any other code sends
                                    ' the piece back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle55_4.Top = ctrl.Top + 53
                                        triangle55_4.Left = ctrl.Left
                                        triangle55_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_4.Top = triangle55_1.Top
                                        triangle55_4.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a vertical snap the row neighbours are checked, first a placed piece 30 pixels
            ' to the left whose d side meets this piece's g side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality works here because the snap has just set this
                                    ' piece's Top and Left to the anchor's row and column.
                                    If triangle55_4.Left - 30 = ctrl2.Left And triangle55_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_4.Top = triangle55_1.Top
                                            triangle55_4.Left = triangle55_1.Left
                                            triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then a placed piece 30 pixels to the right, whose g side meets this piece's d side;
            ' its number goes to chiffre4g for the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle55_4.Left + 30 = ctrl3.Left And triangle55_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle55_4.Top = triangle55_1.Top
                                            triangle55_4.Left = triangle55_1.Left
                                            triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard once more for the spot under the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And ctrl4.Name <> "triangle55_4" Then
                                    triangle55_4.Enabled = True
                                    triangle55_4.Top = triangle55_1.Top
                                    triangle55_4.Left = triangle55_1.Left
                                    triangle55_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the vertical snap: row one pairs the upper piece's b number with chiffre1h
            ' = 5, row two the left neighbour's d number with chiffre1g = 8, row three the right
            ' neighbour's g number with chiffre1d = 1.
            If trg3 = 1 Then
                Dim calculseul1d As New calculseul
                calculseul1d.Show()
                If operation = 1 Then
                    calculseul1d.chiffre1.Text = chiffre2b
                    calculseul1d.chiffre2.Text = chiffre1h
                    calculseul1d.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1d.chiffre1.Text = chiffre2b
                        calculseul1d.chiffre2.Text = chiffre1h
                    Else
                        calculseul1d.chiffre1.Text = chiffre1h
                        calculseul1d.chiffre2.Text = chiffre2b
                    End If
                    calculseul1d.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1d.chiffre1.Text = chiffre2b
                        calculseul1d.chiffre2.Text = chiffre1h
                    Else
                        calculseul1d.chiffre1.Text = chiffre1h
                        calculseul1d.chiffre2.Text = chiffre2b
                    End If
                    calculseul1d.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1d.chiffre1.Text = chiffre2b
                        calculseul1d.chiffre2.Text = chiffre1h
                    Else
                        calculseul1d.chiffre1.Text = chiffre1h
                        calculseul1d.chiffre2.Text = chiffre2b
                    End If
                    calculseul1d.signe1.Text = ":"
                End If
                ' Second row only when the left neighbour was found, ordered per operation as
                ' before.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1d.chiffre3.Text = chiffre3d
                        calculseul1d.chiffre4.Text = chiffre1g
                        calculseul1d.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1d.chiffre3.Text = chiffre3d
                            calculseul1d.chiffre4.Text = chiffre1g
                        Else
                            calculseul1d.chiffre3.Text = chiffre1g
                            calculseul1d.chiffre4.Text = chiffre3d
                        End If
                        calculseul1d.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1d.chiffre3.Text = chiffre3d
                            calculseul1d.chiffre4.Text = chiffre1g
                        Else
                            calculseul1d.chiffre3.Text = chiffre1g
                            calculseul1d.chiffre4.Text = chiffre3d
                        End If
                        calculseul1d.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1d.chiffre3.Text = chiffre3d
                            calculseul1d.chiffre4.Text = chiffre1g
                        Else
                            calculseul1d.chiffre3.Text = chiffre1g
                            calculseul1d.chiffre4.Text = chiffre3d
                        End If
                        calculseul1d.signe2.Text = ":"
                    End If
                End If
                ' Third row only when the right neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1d.chiffre5.Text = chiffre4g
                        calculseul1d.chiffre6.Text = chiffre1d
                        calculseul1d.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1d.chiffre5.Text = chiffre4g
                            calculseul1d.chiffre6.Text = chiffre1d
                        Else
                            calculseul1d.chiffre5.Text = chiffre1d
                            calculseul1d.chiffre6.Text = chiffre4g
                        End If
                        calculseul1d.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1d.chiffre5.Text = chiffre4g
                            calculseul1d.chiffre6.Text = chiffre1d
                        Else
                            calculseul1d.chiffre5.Text = chiffre1d
                            calculseul1d.chiffre6.Text = chiffre4g
                        End If
                        calculseul1d.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1d.chiffre5.Text = chiffre4g
                            calculseul1d.chiffre6.Text = chiffre1d
                        Else
                            calculseul1d.chiffre5.Text = chiffre1d
                            calculseul1d.chiffre6.Text = chiffre4g
                        End If
                        calculseul1d.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled as in the other forms.
                If trd3 = 0 Then
                    calculseul1d.chiffre3.Text = "/"
                    calculseul1d.chiffre4.Text = "/"
                    calculseul1d.resultat2.Text = "/"
                    calculseul1d.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1d.chiffre5.Text = "/"
                    calculseul1d.chiffre6.Text = "/"
                    calculseul1d.resultat3.Text = "/"
                    calculseul1d.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1d.total.Text = "/"
                    calculseul1d.total.Enabled = False
                End If
                ' Operand labels follow the same rule as in the other forms.
                If chiffremultiple = 1 Then
                    calculseul1d.m1.Text = nombrechiffre & " x"
                    calculseul1d.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1d.m3.Text = nombrechiffre & " x"
                        calculseul1d.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1d.m5.Text = nombrechiffre & " x"
                        calculseul1d.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Nothing snapped, whether the drop was too close to socle1 or too far from every anchor:
        ' the piece returns to where triangle55_1 sits.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_4.Top = triangle55_1.Top
            triangle55_4.Left = triangle55_1.Left
        End If
        ' At most one of the three flags can be 1, since each later placement runs only when the
        ' earlier ones failed, so a successful release adds exactly one to the count shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
