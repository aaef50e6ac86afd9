' Handles a mouse release on the piece triangle38_6 in Panel1. It tries to snap the piece against
' a disabled piece whose facing edge carries an accepted colour code, then checks the piece's two
' other edges against neighbours. When a snap succeeds it opens a calculseul window with one to
' three arithmetic rows built from the edge numbers. The three snap attempts run in a fixed order,
' and each runs only if the earlier ones found nothing. Any bad colour or exact overlap sends the
' piece back to triangle38_1's coordinates and ends the handler.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The helpers couleur_triangle and chiffrage take no arguments. Before each call the lookup
    ''' key is placed in couleur1 or chiffre, and right after it couleur or
    ''' chiffred/chiffreg/chiffreb is read. None of the loop variables, name strings or flags used
    ''' here is declared in this method. The first Exit Sub reached decides the outcome: a rejection
    ''' returns before any window is opened or the counter changes.
    ''' </summary>
    Private Sub triangle38_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_6.MouseUpEvent
        ' A right click swaps this control for triangle38_1. The handler leaves here, so the drop
        ' checks below do not run after a right release.
        If e.button = 2 Then
            triangle38_6.Visible = False
            triangle38_1.Visible = True
            triangle38_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button except the right one, which is
        ' handled above, still runs all the drop checks below and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own fixed edge numbers. Each is paired with the number read from
        ' the touching neighbour: 9 with the piece 30 px to the left, 8 with the piece 30 px to
        ' the right, and 4 with the piece 53 px above. This pairing holds in all three attempts
        ' below.
        chiffre1g = 9
        chiffre1d = 8
        chiffre1h = 4
        ' First attempt: snap 30 px to the right of a disabled piece. Each odd-suffix name,
        ' triangle1_1 up to triangle61_5 (183 names), is compared with every control in Panel1, so
        ' a name with no control is simply skipped. The loop does not stop at the first hit, so a
        ' later match overwrites chiffre2d and the snapped position.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count, and only while the drop point lies above
                        ' socle1 by more than one piece height. For example, with socle1.Top = 500
                        ' and triangle1_1 height 53, the Top must be 446 or less. A lower drop
                        ' fails every attempt, and the last block sends the piece back.
                        If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height() Then
                            ' Mid from character 9 removes the eight letters "triangle", so
                            ' triangle38_1 gives the key "coul38_1d". A length of 12 covers the
                            ' whole remaining suffix even for the longest names, such as "61_5".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' This is a ±10 px box on both axes around the spot 30 px right of
                            ' ctrl. Example: ctrl at Left 200, Top 100, with a drop at Left 238,
                            ' Top 95, gives 238 - 230 = 8 and 95 - 100 = -5. Both are inside the
                            ' box, so the piece snaps.
                            If triangle38_6.Top - ctrl.Top <= 10 And triangle38_6.Top - ctrl.Top >= -10 And triangle38_6.Left - (ctrl.Left + 30) <= 10 And triangle38_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d key accepts colour code 1, a g key code 2 and a b key code
                                ' 3. Code 4 is accepted by every edge check in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The number for a d key is read from chiffred, for a g key
                                    ' from chiffreg, and for a b key from chiffreb.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact grid spot so the next two
                                    ' scans can compare positions with plain equality instead of a
                                    ' tolerance. Disabling it puts it in the same state the scans
                                    ' look for on other pieces.
                                    triangle38_6.Top = ctrl.Top
                                    triangle38_6.Left = ctrl.Left + 30
                                    triangle38_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour on the touching edge puts the piece back over
                                    ' triangle38_1 and stops the handler, so no window opens and
                                    ' the counter does not change.
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second edge is checked only after a snap: a disabled piece exactly 30 px to the
        ' right with the same Top. Exact equality works because the snap above moved the piece
        ' onto ctrl's grid. The socle1 height limit is not tested again here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' That neighbour's g edge faces this piece, so the key ends in g
                                ' and codes 2 or 4 pass.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle38_6.Left + 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 only marks that a second row exists. The piece is
                                        ' already in place, so nothing moves.
                                        trd1 = 1
                                    Else
                                        ' A neighbour touching with the wrong colour rejects the
                                        ' whole drop even though the snap succeeded. Enabled is
                                        ' set back to True so the piece is no longer in the placed
                                        ' state.
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        triangle38_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third edge needs a disabled piece exactly 53 px above with the same Left. Its b edge
        ' faces this piece and must carry code 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle38_6.Top - 53 = ctrl3.Top And triangle38_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' The second attempt's upward check writes to the same
                                        ' chiffre4b variable.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        triangle38_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the even-suffix pieces (_2, _4, _6). If any disabled one sits at
        ' exactly this Top and Left, the drop is rejected and the piece returns. It runs whether
        ' or not trg1 is set. The name test stops the piece from matching itself, because
        ' triangle38_6 belongs to this set.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                triangle38_6.Enabled = True
                                triangle38_6.Top = triangle38_1.Top
                                triangle38_6.Left = triangle38_1.Left
                                triangle38_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Show runs before any text is filled in. Any calculseul code that runs while the form is
        ' first shown therefore sees its initial texts, and the rows below are written into a form
        ' that is already visible.
        If trg1 = 1 Then
            Dim new_window5 As New calculseul
            new_window5.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves row one untouched apart from the blanking below.
            If operation = 1 Then
                new_window5.chiffre1.Text = chiffre2d
                new_window5.chiffre2.Text = chiffre1g
                new_window5.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first, and a tie takes
                ' the Else order. Example: chiffre2d = 5 against chiffre1g = 9 gives 9 - 5.
                If chiffre2d > chiffre1g Then
                    new_window5.chiffre1.Text = chiffre2d
                    new_window5.chiffre2.Text = chiffre1g
                Else
                    new_window5.chiffre1.Text = chiffre1g
                    new_window5.chiffre2.Text = chiffre2d
                End If
                new_window5.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd
                ' 0.73 gives Int(2.46) = 2, which puts this piece's own number first. Only the
                ' order of the factors is random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    new_window5.chiffre1.Text = chiffre2d
                    new_window5.chiffre2.Text = chiffre1g
                Else
                    new_window5.chiffre1.Text = chiffre1g
                    new_window5.chiffre2.Text = chiffre2d
                End If
                new_window5.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first rule, so 9 and 3 are shown as 9 : 3.
                If chiffre2d > chiffre1g Then
                    new_window5.chiffre1.Text = chiffre2d
                    new_window5.chiffre2.Text = chiffre1g
                Else
                    new_window5.chiffre1.Text = chiffre1g
                    new_window5.chiffre2.Text = chiffre2d
                End If
                new_window5.signe1.Text = ":"
            End If
            ' Row two exists only when the piece 30 px to the right matched. It pairs that piece's
            ' chiffre3g with chiffre1d, using the same sign and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    new_window5.chiffre3.Text = chiffre3g
                    new_window5.chiffre4.Text = chiffre1d
                    new_window5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        new_window5.chiffre3.Text = chiffre3g
                        new_window5.chiffre4.Text = chiffre1d
                    Else
                        new_window5.chiffre3.Text = chiffre1d
                        new_window5.chiffre4.Text = chiffre3g
                    End If
                    new_window5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        new_window5.chiffre3.Text = chiffre3g
                        new_window5.chiffre4.Text = chiffre1d
                    Else
                        new_window5.chiffre3.Text = chiffre1d
                        new_window5.chiffre4.Text = chiffre3g
                    End If
                    new_window5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        new_window5.chiffre3.Text = chiffre3g
                        new_window5.chiffre4.Text = chiffre1d
                    Else
                        new_window5.chiffre3.Text = chiffre1d
                        new_window5.chiffre4.Text = chiffre3g
                    End If
                    new_window5.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the number from the piece above (chiffre4b) with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    new_window5.chiffre5.Text = chiffre4b
                    new_window5.chiffre6.Text = chiffre1h
                    new_window5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        new_window5.chiffre5.Text = chiffre4b
                        new_window5.chiffre6.Text = chiffre1h
                    Else
                        new_window5.chiffre5.Text = chiffre1h
                        new_window5.chiffre6.Text = chiffre4b
                    End If
                    new_window5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        new_window5.chiffre5.Text = chiffre4b
                        new_window5.chiffre6.Text = chiffre1h
                    Else
                        new_window5.chiffre5.Text = chiffre1h
                        new_window5.chiffre6.Text = chiffre4b
                    End If
                    new_window5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        new_window5.chiffre5.Text = chiffre4b
                        new_window5.chiffre6.Text = chiffre1h
                    Else
                        new_window5.chiffre5.Text = chiffre1h
                        new_window5.chiffre6.Text = chiffre4b
                    End If
                    new_window5.signe3.Text = ":"
                End If
            End If
            ' A row without a match shows "/" in both operands, and its answer box is disabled so
            ' nothing can be entered there.
            If trd1 = 0 Then
                new_window5.chiffre3.Text = "/"
                new_window5.chiffre4.Text = "/"
                new_window5.resultat2.Text = "/"
                new_window5.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                new_window5.chiffre5.Text = "/"
                new_window5.chiffre6.Text = "/"
                new_window5.resultat3.Text = "/"
                new_window5.resultat3.Enabled = False
            End If
            ' total is blanked only when row one is the sole exercise.
            If trd1 = 0 And trh1 = 0 Then
                new_window5.total.Text = "/"
                new_window5.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets the label text nombrechiffre
            ' followed by " x". Row one always gets it, while rows two and three get it only if
            ' they matched. For example, nombrechiffre 3 gives "3 x".
            If chiffremultiple = 1 Then
                new_window5.m1.Text = nombrechiffre & " x"
                new_window5.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    new_window5.m3.Text = nombrechiffre & " x"
                    new_window5.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    new_window5.m5.Text = nombrechiffre & " x"
                    new_window5.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only if the first found nothing: snap 30 px to the left of a
        ' disabled piece. That piece's g edge must carry code 2 or 4, and its number is paired
        ' with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height() Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The same ±10 px box, now centred on ctrl.Left - 30. For example,
                                ' ctrl at Left 200 gives a target of 170, so drops with Left from
                                ' 160 to 180 qualify.
                                If triangle38_6.Top - ctrl.Top <= 10 And triangle38_6.Top - ctrl.Top >= -10 And triangle38_6.Left - (ctrl.Left - 30) <= 10 And triangle38_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_6.Top = ctrl.Top
                                        triangle38_6.Left = ctrl.Left - 30
                                        triangle38_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is never cleared
                                        ' in this handler, so it stays 1 through later releases.
                                        gauche = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A disabled piece exactly 30 px to the left, with the same Top, must show code 1 or 4
            ' on its d edge. Its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle38_6.Left - 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upward check is identical to the first attempt's: a piece 53 px higher whose b
            ' edge carries code 3 or 4, with its number stored in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle38_6.Top - 53 = ctrl3.Top And triangle38_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection on the even-suffix pieces, run whether or not trg2 is
            ' set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                    triangle38_6.Enabled = True
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    triangle38_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the second attempt. Row one pairs chiffre2g with chiffre1d (the snap
            ' target on the right), row two pairs chiffre3d with chiffre1g (the piece on the
            ' left), and row three pairs chiffre4b with chiffre1h (the piece above).
            If trg2 = 1 Then
                Dim new_window44 As New calculseul
                new_window44.Show()
                If operation = 1 Then
                    new_window44.chiffre1.Text = chiffre2g
                    new_window44.chiffre2.Text = chiffre1d
                    new_window44.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        new_window44.chiffre1.Text = chiffre2g
                        new_window44.chiffre2.Text = chiffre1d
                    Else
                        new_window44.chiffre1.Text = chiffre1d
                        new_window44.chiffre2.Text = chiffre2g
                    End If
                    new_window44.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The factor order is random, as in the first attempt: a result of 1 puts the
                    ' neighbour's number first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        new_window44.chiffre1.Text = chiffre2g
                        new_window44.chiffre2.Text = chiffre1d
                    Else
                        new_window44.chiffre1.Text = chiffre1d
                        new_window44.chiffre2.Text = chiffre2g
                    End If
                    new_window44.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        new_window44.chiffre1.Text = chiffre2g
                        new_window44.chiffre2.Text = chiffre1d
                    Else
                        new_window44.chiffre1.Text = chiffre1d
                        new_window44.chiffre2.Text = chiffre2g
                    End If
                    new_window44.signe1.Text = ":"
                End If
                ' Row two's pairing is the mirror of the first attempt's: here the side neighbour
                ' lies to the left, so its d number meets chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        new_window44.chiffre3.Text = chiffre3d
                        new_window44.chiffre4.Text = chiffre1g
                        new_window44.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            new_window44.chiffre3.Text = chiffre3d
                            new_window44.chiffre4.Text = chiffre1g
                        Else
                            new_window44.chiffre3.Text = chiffre1g
                            new_window44.chiffre4.Text = chiffre3d
                        End If
                        new_window44.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            new_window44.chiffre3.Text = chiffre3d
                            new_window44.chiffre4.Text = chiffre1g
                        Else
                            new_window44.chiffre3.Text = chiffre1g
                            new_window44.chiffre4.Text = chiffre3d
                        End If
                        new_window44.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            new_window44.chiffre3.Text = chiffre3d
                            new_window44.chiffre4.Text = chiffre1g
                        Else
                            new_window44.chiffre3.Text = chiffre1g
                            new_window44.chiffre4.Text = chiffre3d
                        End If
                        new_window44.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        new_window44.chiffre5.Text = chiffre4b
                        new_window44.chiffre6.Text = chiffre1h
                        new_window44.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            new_window44.chiffre5.Text = chiffre4b
                            new_window44.chiffre6.Text = chiffre1h
                        Else
                            new_window44.chiffre5.Text = chiffre1h
                            new_window44.chiffre6.Text = chiffre4b
                        End If
                        new_window44.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            new_window44.chiffre5.Text = chiffre4b
                            new_window44.chiffre6.Text = chiffre1h
                        Else
                            new_window44.chiffre5.Text = chiffre1h
                            new_window44.chiffre6.Text = chiffre4b
                        End If
                        new_window44.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            new_window44.chiffre5.Text = chiffre4b
                            new_window44.chiffre6.Text = chiffre1h
                        Else
                            new_window44.chiffre5.Text = chiffre1h
                            new_window44.chiffre6.Text = chiffre4b
                        End If
                        new_window44.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and disabled exactly as in the first attempt.
                If trd2 = 0 Then
                    new_window44.chiffre3.Text = "/"
                    new_window44.chiffre4.Text = "/"
                    new_window44.resultat2.Text = "/"
                    new_window44.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    new_window44.chiffre5.Text = "/"
                    new_window44.chiffre6.Text = "/"
                    new_window44.resultat3.Text = "/"
                    new_window44.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    new_window44.total.Text = "/"
                    new_window44.total.Enabled = False
                End If
                ' The labels follow the same rule: m1/m2 always, and m3 to m6 only for rows that
                ' matched.
                If chiffremultiple = 1 Then
                    new_window44.m1.Text = nombrechiffre & " x"
                    new_window44.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        new_window44.m3.Text = nombrechiffre & " x"
                        new_window44.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        new_window44.m5.Text = nombrechiffre & " x"
                        new_window44.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, run only if neither side snap worked: place the piece 53 px below a
        ' disabled piece. That piece's b edge must carry code 3 or 4, and its number is paired
        ' with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height() Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' A ±10 px box around the spot ctrl.Top + 53, ctrl.Left. For
                                ' example, ctrl at Top 100 accepts drops with Top from 143 to 163
                                ' and Left within 10 of ctrl.Left.
                                If triangle38_6.Top - ctrl.Top - 53 <= 10 And triangle38_6.Top - ctrl.Top - 53 >= -10 And triangle38_6.Left - ctrl.Left <= 10 And triangle38_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle38_6.Top = ctrl.Top + 53
                                        triangle38_6.Left = ctrl.Left
                                        triangle38_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping below, both sides are checked. A piece 30 px to the left must show d
            ' code 1 or 4 (stored in chiffre3d), and in the next block a piece 30 px to the right
            ' must show g code 2 or 4 (stored in chiffre4g). There is no upward check, because the
            ' snap target is itself the piece above.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle38_6.Left - 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle38_6.Left + 30 = ctrl3.Left And triangle38_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection once more, run whether or not trg3 is set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                    triangle38_6.Enabled = True
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    triangle38_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the third attempt. Row one pairs chiffre2b with chiffre1h, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4g with chiffre1d. At most one
            ' of the three window blocks runs per release, since each attempt needs the earlier
            ' flags to be 0.
            If trg3 = 1 Then
                Dim new_window44 As New calculseul
                new_window44.Show()
                If operation = 1 Then
                    new_window44.chiffre1.Text = chiffre2b
                    new_window44.chiffre2.Text = chiffre1h
                    new_window44.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater operand first, as before. For example, chiffre2b = 6 against
                    ' chiffre1h = 4 shows 6 - 4.
                    If chiffre2b > chiffre1h Then
                        new_window44.chiffre1.Text = chiffre2b
                        new_window44.chiffre2.Text = chiffre1h
                    Else
                        new_window44.chiffre1.Text = chiffre1h
                        new_window44.chiffre2.Text = chiffre2b
                    End If
                    new_window44.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        new_window44.chiffre1.Text = chiffre2b
                        new_window44.chiffre2.Text = chiffre1h
                    Else
                        new_window44.chiffre1.Text = chiffre1h
                        new_window44.chiffre2.Text = chiffre2b
                    End If
                    new_window44.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        new_window44.chiffre1.Text = chiffre2b
                        new_window44.chiffre2.Text = chiffre1h
                    Else
                        new_window44.chiffre1.Text = chiffre1h
                        new_window44.chiffre2.Text = chiffre2b
                    End If
                    new_window44.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        new_window44.chiffre3.Text = chiffre3d
                        new_window44.chiffre4.Text = chiffre1g
                        new_window44.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            new_window44.chiffre3.Text = chiffre3d
                            new_window44.chiffre4.Text = chiffre1g
                        Else
                            new_window44.chiffre3.Text = chiffre1g
                            new_window44.chiffre4.Text = chiffre3d
                        End If
                        new_window44.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            new_window44.chiffre3.Text = chiffre3d
                            new_window44.chiffre4.Text = chiffre1g
                        Else
                            new_window44.chiffre3.Text = chiffre1g
                            new_window44.chiffre4.Text = chiffre3d
                        End If
                        new_window44.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            new_window44.chiffre3.Text = chiffre3d
                            new_window44.chiffre4.Text = chiffre1g
                        Else
                            new_window44.chiffre3.Text = chiffre1g
                            new_window44.chiffre4.Text = chiffre3d
                        End If
                        new_window44.signe2.Text = ":"
                    End If
                End If
                ' Row three here comes from the side piece 30 px to the right rather than from
                ' above, which is why it uses chiffre4g and chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        new_window44.chiffre5.Text = chiffre4g
                        new_window44.chiffre6.Text = chiffre1d
                        new_window44.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            new_window44.chiffre5.Text = chiffre4g
                            new_window44.chiffre6.Text = chiffre1d
                        Else
                            new_window44.chiffre5.Text = chiffre1d
                            new_window44.chiffre6.Text = chiffre4g
                        End If
                        new_window44.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            new_window44.chiffre5.Text = chiffre4g
                            new_window44.chiffre6.Text = chiffre1d
                        Else
                            new_window44.chiffre5.Text = chiffre1d
                            new_window44.chiffre6.Text = chiffre4g
                        End If
                        new_window44.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            new_window44.chiffre5.Text = chiffre4g
                            new_window44.chiffre6.Text = chiffre1d
                        Else
                            new_window44.chiffre5.Text = chiffre1d
                            new_window44.chiffre6.Text = chiffre4g
                        End If
                        new_window44.signe3.Text = ":"
                    End If
                End If
                ' A missing side leaves its row as "/" and disables its answer box. total is
                ' blanked only if both rows are missing.
                If trd3 = 0 Then
                    new_window44.chiffre3.Text = "/"
                    new_window44.chiffre4.Text = "/"
                    new_window44.resultat2.Text = "/"
                    new_window44.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    new_window44.chiffre5.Text = "/"
                    new_window44.chiffre6.Text = "/"
                    new_window44.resultat3.Text = "/"
                    new_window44.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    new_window44.total.Text = "/"
                    new_window44.total.Enabled = False
                End If
                ' Label rule as in the other windows: m3/m4 only with trd3, and m5/m6 only with
                ' trh3.
                If chiffremultiple = 1 Then
                    new_window44.m1.Text = nombrechiffre & " x"
                    new_window44.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        new_window44.m3.Text = nombrechiffre & " x"
                        new_window44.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        new_window44.m5.Text = nombrechiffre & " x"
                        new_window44.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Nothing snapped. Colour and overlap rejections have already exited, so this is the drop
        ' that touched nothing acceptable. The piece goes back to triangle38_1's coordinates, and
        ' its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_6.Top = triangle38_1.Top
            triangle38_6.Left = triangle38_1.Left
        End If

        ' At most one of the three flags can be 1, so a successful release raises compteurtriangle
        ' by exactly one. The new value is then written to compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
