' Handles the mouse release on the piece triangle46_6 by trying to fit it against pieces already
' laid in Panel1 and, on a fit, opening a calculseul form with the arithmetic to solve. Three
' placements are tried in turn: with a placed piece on its left, then on its right, then above it.
' Each one first finds a neighbour within 10 pixels and snaps the piece to an exact offset (30
' pixels sideways or 53 pixels down). It then checks the two other neighbours at exact offsets.
' Edge fit is judged by building a "coul" name from the neighbour's control name and reading
' couleur after calling couleur_triangle, and the edge number comes through chiffrage. Those
' numbers are kept in shared fields such as chiffre2d, chiffre3g and chiffre4b, which the
' form-filling code reads afterwards. A colour mismatch, or landing exactly on another placed
' even-suffix piece, puts the piece on triangle46_1's position and ends the handler; each accepted
' placement adds one to the counter shown in compteur.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Control flows as a cascade: the second attempt runs only if the first found no neighbour,
    ''' and the third only if both failed, so at most one calculseul form opens per release.
    ''' </summary>
    Private Sub triangle46_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_6.MouseUpEvent
        If e.button = 2 Then 'clic droit
            ' A right click swaps the visible piece to triangle46_1, and the rest of the handler
            ' does not run for this event.
            triangle46_6.Visible = False
            ' Only visibility and z-order change here: triangle46_6 keeps its current position and
            ' Enabled state while hidden.
            triangle46_1.Visible = True
            triangle46_1.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for the left button; any button other than 1 or 2 still runs
        ' all the snapping below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine shared flags record, per attempt (suffix 1, 2 or 3), which neighbours
        ' matched: trg for the one that positions the piece, trd and trh for the two further
        ' neighbours. They must be reset on every release because they decide which form rows are
        ' filled and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers of this piece: 2 is paired with a neighbour value read from a d colour
        ' name, 3 with one read from a g name, and 6 with one read from a b name, as the form rows
        ' below show.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1h = 6

        ' Scans the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only. Each name
        ' is found by walking every control in Panel1, so a name with no control is simply
        ' skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                'recherche du contrôle
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then 'si c'est le bon nom recherché
                        ' Only pieces with Enabled = False, the state this handler gives a snapped
                        ' piece, can be snapped to. The piece must also be higher than socle1's
                        ' top minus one triangle1_1 height, so drops close to the base are never
                        ' snapped in this stage.
                        If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.height Then
                            ' Mid from character 9 drops the 8 letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The trailing letter selects the
                            ' neighbour's edge, and couleur is tested right after couleur_triangle
                            ' runs with this couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance box: the piece's Top must be within 10 pixels of the
                            ' neighbour's Top, and its Left within 10 of the neighbour's Left +
                            ' 30. Example: a neighbour at Left 100, Top 40 and a drop at Left 137,
                            ' Top 35 give 7 and -5, so it matches; Left 141 gives 11 and fails.
                            If triangle46_6.Top - ctrl.Top <= 10 And triangle46_6.Top - ctrl.Top >= -10 And triangle46_6.Left - (ctrl.Left + 30) <= 10 And triangle46_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Every colour from 1 to 4 fits a neighbour's d edge. Any other
                                ' value inside the tolerance box rejects the drop, puts the piece
                                ' on triangle46_1's position and leaves before the counter or any
                                ' form.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given the same coul name, and its d result is
                                    ' copied to chiffre2d, which row 1 of the form shows against
                                    ' chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' checks that follow compare positions by equality, not with
                                    ' the 10 pixel tolerance.
                                    triangle46_6.Top = ctrl.Top
                                    triangle46_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the state the scans
                                    ' require of a neighbour, so later drops of other pieces can
                                    ' fit against it; the reject paths below set Enabled back to
                                    ' True.
                                    triangle46_6.Enabled = False
                                    ' trg1 = 1 enables the right and upper neighbour checks, the
                                    ' calculg form and the counter, and prevents the second and
                                    ' third attempts from running.
                                    trg1 = 1
                                Else
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour: a placed odd-suffix piece whose Left is exactly 30 pixels greater at
        ' the same Top, judged through its g colour name.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    'recherche du contrôle
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then 'si c'est le bon nom recherché
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle46_6.Left + 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                    ' Only colours 1 and 4 fit a g edge. A mismatch moves the
                                    ' already snapped piece onto triangle46_1's position and
                                    ' re-enables it, undoing the placement, then ends the handler
                                    ' with no form and no count.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept in chiffre3g for row 2, where it is paired with
                                        ' this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        triangle46_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper neighbour: a placed odd-suffix piece exactly 53 pixels higher at the same Left,
        ' judged through its b colour, where only 2 and 4 fit. This check does not depend on the
        ' right neighbour, so trh1 can be 1 while trd1 is 0.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle46_6.Top - 53 = ctrl3.Top And triangle46_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept in chiffre4b for row 3, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        triangle46_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard over suffixes 2, 4 and 6: if another placed even-suffix piece has exactly
        ' the same Top and Left, the drop is undone and the handler ends. The name test excludes
        ' triangle46_6, which is itself disabled after a snap; the guard runs even when trg1 is 0.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                triangle46_6.Enabled = True
                                triangle46_6.Top = triangle46_1.Top
                                triangle46_6.Left = triangle46_1.Left
                                triangle46_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
    
        ' Each successful attempt opens a new calculseul form, shows it and then fills its labels.
        ' Row 1 always holds chiffre2d against chiffre1g; rows 2 and 3 are filled only when trd1
        ' or trh1 matched.
        If trg1 = 1 Then
            Dim calculg As New calculseul
            calculg.Show()
            ' operation picks the sign. For 1 the order is fixed. For 2 and 4 the larger value
            ' goes first: chiffre2d = 4 with chiffre1g = 2 shows 4 - 2, and chiffre2d = 1 shows 2
            ' - 1. For 3 the order is random. Any other value leaves the row's labels as the form
            ' set them.
            If operation = 1 Then
                calculg.chiffre1.Text = chiffre2d
                calculg.chiffre2.Text = chiffre1g
                calculg.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd is in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2: Rnd = 0.73 gives Int(2.46) = 2, and this piece's own number goes
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so the first
                ' operand is never the smaller one; on a tie the Else branch shows the same two
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same sign and
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculg.chiffre3.Text = chiffre3g
                    calculg.chiffre4.Text = chiffre1d
                    calculg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so two multiplication rows in one form
                    ' can be ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculg.chiffre5.Text = chiffre4b
                    calculg.chiffre6.Text = chiffre1h
                    calculg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled, so only rows with a match can be answered.
            If trd1 = 0 Then
                calculg.chiffre3.Text = "/"
                calculg.chiffre4.Text = "/"
                calculg.resultat2.Text = "/"
                calculg.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculg.chiffre5.Text = "/"
                calculg.chiffre6.Text = "/"
                calculg.resultat3.Text = "/"
                calculg.resultat3.Enabled = False
            End If

            ' With neither extra row, total also shows "/" and is disabled, leaving row 1's result
            ' as the form's only input.
            If trd1 = 0 And trh1 = 0 Then
                calculg.total.Text = "/"
                calculg.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the operand labels of each filled row get the text
            ' nombrechiffre & " x", such as "3 x" for 3. Rows marked "/" keep their m labels
            ' unchanged.
            If chiffremultiple = 1 Then
                calculg.m1.Text = nombrechiffre & " x"
                calculg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculg.m3.Text = nombrechiffre & " x"
                    calculg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculg.m5.Text = nombrechiffre & " x"
                    calculg.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'NOUVEAU TRIANGLE
        If trg1 = 0 Then
            ' Second attempt, reached only when the first found no neighbour: the piece is tried
            ' 30 pixels to the left of a placed piece, judged through that piece's g colour.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    'recherche du contrôle
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'si c'est le bon nom recherché
                            ' Same placed-piece and height conditions as the first attempt's first
                            ' stage.
                            If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Mirror of the first tolerance box, with target Left at the
                                ' neighbour's Left - 30. Example: a neighbour at Left 100 and a
                                ' drop at Left 75 give 75 - 70 = 5, which is accepted.
                                If triangle46_6.Top - ctrl.Top <= 10 And triangle46_6.Top - ctrl.Top >= -10 And triangle46_6.Left - (ctrl.Left - 30) <= 10 And triangle46_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g edge again accepts only colours 1 and 4; a mismatch in
                                    ' range puts the piece on triangle46_1's position and ends the
                                    ' handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row 1 of calculd.
                                        chiffre2g = chiffreg
                                        triangle46_6.Top = ctrl.Top
                                        ' The exact snap to Left - 30 lets the following checks
                                        ' use equality.
                                        triangle46_6.Left = ctrl.Left - 30
                                        triangle46_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared field set only on this path, and this
                                        ' handler never sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the snapped piece: exactly 30 pixels to the left at the same Top,
            ' judged through its d colour, where 1 to 4 all fit.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'recherche du contrôle
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then 'si c'est le bon nom recherché
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_6.Left - 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Undoing the snap needs the re-enable because the
                                            ' piece was disabled when it was positioned.
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour check, the same as in the first attempt: 53 pixels up, b colour 2 or
            ' 4, with the number kept in chiffre4b for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle46_6.Top - 53 = ctrl3.Top And triangle46_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap guard runs again because this attempt may have moved the piece onto
            ' another placed piece's exact spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                    triangle46_6.Enabled = True
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    triangle46_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for the second attempt pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h, with the same operation rules as the first
            ' form.
            If trg2 = 1 Then
                Dim calculd As New calculseul
                calculd.Show()
                If operation = 1 Then
                    calculd.chiffre1.Text = chiffre2g
                    calculd.chiffre2.Text = chiffre1d
                    calculd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour matched; otherwise the "/" block
                ' below blanks it.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' Each row reseeds and draws its own order, as in the first form.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the upper neighbour's chiffre4b against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre5.Text = chiffre4b
                        calculd.chiffre6.Text = chiffre1h
                        calculd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get "/" and disabled result boxes, as in the first form.
                If trd2 = 0 Then
                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False
                End If

                ' With only row 1 filled, the total box is blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calculd.total.Text = "/"
                    calculd.total.Enabled = False
                End If


                ' The m labels get the nombrechiffre prefix only for rows that are filled.
                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, reached only when neither side placement matched: the piece goes 53
        ' pixels below a placed piece, judged through that piece's b colour (2 or 4).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    'recherche du contrôle
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'si c'est le bon nom recherché
                            If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Target Top is the neighbour's Top + 53 at the same Left, with 10
                                ' pixels of tolerance each way. Example: a neighbour at Top 40 and
                                ' a drop at Top 100 give 100 - 40 - 53 = 7, which is accepted.
                                If triangle46_6.Top - ctrl.Top - 53 <= 10 And triangle46_6.Top - ctrl.Top - 53 >= -10 And triangle46_6.Left - ctrl.Left <= 10 And triangle46_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h in row 1 of calculh.
                                        chiffre2b = chiffreb
                                        ' The exact snap to Top + 53 lets the side checks below
                                        ' compare by equality.
                                        triangle46_6.Top = ctrl.Top + 53
                                        triangle46_6.Left = ctrl.Left
                                        triangle46_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour: exactly 30 pixels to the left, d colour 1 to 4, with the number kept
            ' in chiffre3d as in the second attempt.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'recherche du contrôle
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then 'si c'est le bon nom recherché
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_6.Left - 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour: exactly 30 pixels to the right, g colour 1 or 4. Its flag is trh3
            ' and its number chiffre4g, so in this form row 3 holds the right neighbour, not the
            ' upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle46_6.Left + 30 = ctrl3.Left And triangle46_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap guard runs again after this attempt's snap, with the same exact-position
            ' test.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                    triangle46_6.Enabled = True
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    triangle46_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calculh As New calculseul
                calculh.Show()
                If operation = 1 Then
                    calculh.chiffre1.Text = chiffre2b
                    calculh.chiffre2.Text = chiffre1h
                    calculh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculh.chiffre1.Text = chiffre2b
                        calculh.chiffre2.Text = chiffre1h
                    Else
                        calculh.chiffre1.Text = chiffre1h
                        calculh.chiffre2.Text = chiffre2b
                    End If
                    calculh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculh.chiffre1.Text = chiffre2b
                        calculh.chiffre2.Text = chiffre1h
                    Else
                        calculh.chiffre1.Text = chiffre1h
                        calculh.chiffre2.Text = chiffre2b
                    End If
                    calculh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculh.chiffre1.Text = chiffre2b
                        calculh.chiffre2.Text = chiffre1h
                    Else
                        calculh.chiffre1.Text = chiffre1h
                        calculh.chiffre2.Text = chiffre2b
                    End If
                    calculh.signe1.Text = ":"
                End If

                ' Row 2 is filled only if the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculh.chiffre3.Text = chiffre3d
                        calculh.chiffre4.Text = chiffre1g
                        calculh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If
                        calculh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If
                        calculh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If
                        calculh.signe2.Text = ":"
                    End If
                End If

                ' Row 3 here shows chiffre4g against chiffre1d, following the right neighbour
                ' found above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculh.chiffre5.Text = chiffre4g
                        calculh.chiffre6.Text = chiffre1d
                        calculh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculh.chiffre5.Text = chiffre4g
                            calculh.chiffre6.Text = chiffre1d
                        Else
                            calculh.chiffre5.Text = chiffre1d
                            calculh.chiffre6.Text = chiffre4g
                        End If
                        calculh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculh.chiffre5.Text = chiffre4g
                            calculh.chiffre6.Text = chiffre1d
                        Else
                            calculh.chiffre5.Text = chiffre1d
                            calculh.chiffre6.Text = chiffre4g
                        End If
                        calculh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculh.chiffre5.Text = chiffre4g
                            calculh.chiffre6.Text = chiffre1d
                        Else
                            calculh.chiffre5.Text = chiffre1d
                            calculh.chiffre6.Text = chiffre4g
                        End If
                        calculh.signe3.Text = ":"
                    End If
                End If

                ' The same "/" filling for missing rows as in the other two forms.
                If trd3 = 0 Then
                    calculh.chiffre3.Text = "/"
                    calculh.chiffre4.Text = "/"
                    calculh.resultat2.Text = "/"
                    calculh.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculh.chiffre5.Text = "/"
                    calculh.chiffre6.Text = "/"
                    calculh.resultat3.Text = "/"
                    calculh.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculh.total.Text = "/"
                    calculh.total.Enabled = False
                End If


                ' The nombrechiffre prefix again covers only filled rows.
                If chiffremultiple = 1 Then
                    calculh.m1.Text = nombrechiffre & " x"
                    calculh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculh.m3.Text = nombrechiffre & " x"
                        calculh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculh.m5.Text = nombrechiffre & " x"
                        calculh.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No attempt matched, so the piece, still enabled, is put on triangle46_1's position
        ' whatever the release point was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_6.Top = triangle46_1.Top
            triangle46_6.Left = triangle46_1.Left
        End If

        ' Each accepted placement adds exactly one to compteurtriangle, however many neighbours
        ' matched, and compteur shows the new value. Every reject path exits before this step, so
        ' rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
