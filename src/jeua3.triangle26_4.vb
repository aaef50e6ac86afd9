' Handles dropping one puzzle piece on the jeua3 form, fitting it against pieces already placed in
' Panel1 and opening a calculseul arithmetic exercise built from the numbers on the touching
' edges. Pieces are found by building names such as "triangle12_3" and comparing them with every
' control in the panel, and a control counts as placed while it is disabled. Matching is done
' through form-level state: couleur1 is set before couleur_triangle and couleur is read
' afterwards, and chiffre is set before chiffrage and one of chiffred, chiffreg or chiffreb is
' read afterwards. The trg, trd and trh flags record which pass found an anchor and which extra
' neighbours it found. Those flags then decide which exercise rows are filled, and operation,
' chiffremultiple and nombrechiffre shape the text in those rows.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of piece triangle26_4. A right-click swaps it for triangle26_5.
    ''' Otherwise the piece is tested in three exclusive passes for a placed odd-numbered piece to
    ''' lock against: one to its left, one to its right, or one above it. On success an exercise
    ''' window opens and the counter goes up.
    ''' </summary>
    Private Sub triangle26_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_4.MouseUpEvent
        ' Button value 2 is the right button here. The piece is swapped for triangle26_5 in place,
        ' and BringToFront keeps the new piece above any overlapping panel controls. This path
        ' skips the flag reset, snapping and counter.
        If e.button = 2 Then
            triangle26_4.Visible = False
            triangle26_5.Visible = True
            triangle26_5.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown, but any button other than 2 still goes on to the
        ' snapping logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These flags are not declared in this method, so they outlive each call. Resetting them
        ' on every release stops a previous drop's 1 from choosing the wrong pass or filling
        ' exercise rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers: g pairs with a piece to its left, d with a
        ' piece to its right, and h with a piece above it. For example, under addition with a left
        ' neighbour showing 3, row 1 reads 3 + 5.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 4

        ' Only odd-suffixed names (_1, _3, _5) are tried as anchors, which is 61 × 3 = 183 names.
        ' Each name is compared with every control in Panel1, so the cost grows with names times
        ' controls, and names with no matching control are simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height test keeps drops near the base from anchoring. With
                        ' socle1.Top = 500 and a piece height of 53, Top must be below 447; a
                        ' lower drop finds no anchor in this pass.
                        If ctrl.Enabled = False And triangle26_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix.
                            ' "triangle12_3" yields "12_3", so couleur1 becomes "coul12_3d",
                            ' naming the candidate's d side, which faces this piece's left edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed odd piece before the distance
                            ' test, not just for the one in range, and the couleur test below
                            ' reads the value that follows it.
                            couleur_triangle()
                            ' The drop must land within ±10 px on both axes of the spot 30 px
                            ' right of the candidate. With the candidate at Left 100, Top 200, a
                            ' drop at Left 137, Top 195 gives 7 and -5 and matches; Left 141 gives
                            ' 11 and does not.
                            If triangle26_4.Top - ctrl.Top <= 10 And triangle26_4.Top - ctrl.Top >= -10 And triangle26_4.Left - (ctrl.Left + 30) <= 10 And triangle26_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a d side couleur 3 or 4 is accepted. Elsewhere a g side
                                ' accepts 2 or 4 and a b side accepts 1 or 4, so 4 fits every
                                ' side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre gets the same key as couleur1 before chiffrage runs,
                                    ' and the anchor's number is then read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour checks
                                    ' below use exact equality instead of a tolerance. The scan
                                    ' does not stop after a match, so later candidates are tested
                                    ' against the snapped position.
                                    triangle26_4.Top = ctrl.Top
                                    triangle26_4.Left = ctrl.Left + 30
                                    triangle26_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle26_1's
                                    ' position and leaves the handler, so no exercise opens, the
                                    ' counter stays put and passes 2 and 3 never run.
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next
        Next

        ' With an anchor on the left, this looks for a placed piece exactly 30 px to the right at
        ' the same Top. It feeds row 2 of the exercise.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side faces this piece's right edge, whose
                                ' number is chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only works because the anchor step already
                                ' snapped this piece onto the 30 px grid step.
                                If triangle26_4.Left + 30 = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour of the wrong colour undoes the whole
                                        ' placement: the piece returns home and is re-enabled so
                                        ' it can be dragged again. The handler exits before any
                                        ' window or counter change, and trg1 is left at 1 until
                                        ' the next release resets it.
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        triangle26_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next
            Next
        End If

        ' This looks for a placed piece exactly 53 px higher at the same Left. Its b side is
        ' matched against chiffre1h and feeds row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle26_4.Top - 53 = ctrl3.Top And triangle26_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        triangle26_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next
            Next
        End If

        ' This overlap guard checks even-suffixed pieces (_2, _4, _6) sitting at exactly this
        ' piece's Top and Left. The name test excludes this piece, which is even-suffixed and may
        ' now be disabled. The guard runs even when trg1 is 0, so a drop exactly on a placed even
        ' piece ends the handler before passes 2 and 3.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.Name <> "triangle26_4" Then
                                triangle26_4.Enabled = True
                                triangle26_4.Top = triangle26_1.Top
                                triangle26_4.Left = triangle26_1.Left
                                triangle26_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next
        Next

        ' The exercise window is built only when pass 1 anchored. Row 1 uses the anchor; rows 2
        ' and 3 are used only if trd1 or trh1 found neighbours.
        If trg1 = 1 Then
            Dim resu As New calculseul
            ' Show is non-modal, so the labels are filled after the window is already visible, and
            ' the handler returns without waiting for an answer.
            resu.Show()

            ' Values 1 to 4 of operation select +, -, x or :. Any other value leaves row 1's
            ' numbers and sign untouched.
            If operation = 1 Then
                resu.chiffre1.Text = chiffre2d
                resu.chiffre2.Text = chiffre1g
                resu.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is not negative. With
                ' chiffre2d = 3 and chiffre1g = 5 the row reads 5 - 3, and equal values take the
                ' else branch with the same result.
                If chiffre2d > chiffre1g Then
                    resu.chiffre1.Text = chiffre2d
                    resu.chiffre2.Text = chiffre1g
                Else
                    resu.chiffre1.Text = chiffre1g
                    resu.chiffre2.Text = chiffre2d
                End If
                resu.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int gives 1 or 2 with equal chance, which randomises the order of
                ' the factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resu.chiffre1.Text = chiffre2d
                    resu.chiffre2.Text = chiffre1g
                Else
                    resu.chiffre1.Text = chiffre1g
                    resu.chiffre2.Text = chiffre2d
                End If

                resu.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so 2 and 8 become 8 : 2. Nothing
                ' here checks that the quotient is whole.
                If chiffre2d > chiffre1g Then
                    resu.chiffre1.Text = chiffre2d
                    resu.chiffre2.Text = chiffre1g
                Else
                    resu.chiffre1.Text = chiffre1g
                    resu.chiffre2.Text = chiffre2d
                End If
                resu.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same ordering
            ' rules as row 1 for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    resu.chiffre3.Text = chiffre3g
                    resu.chiffre4.Text = chiffre1d
                    resu.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resu.chiffre3.Text = chiffre3g
                        resu.chiffre4.Text = chiffre1d
                    Else
                        resu.chiffre3.Text = chiffre1d
                        resu.chiffre4.Text = chiffre3g
                    End If
                    resu.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resu.chiffre3.Text = chiffre3g
                        resu.chiffre4.Text = chiffre1d
                    Else
                        resu.chiffre3.Text = chiffre1d
                        resu.chiffre4.Text = chiffre3g

                    End If
                    resu.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resu.chiffre3.Text = chiffre3g
                        resu.chiffre4.Text = chiffre1d
                    Else
                        resu.chiffre3.Text = chiffre1d
                        resu.chiffre4.Text = chiffre3g
                    End If
                    resu.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    resu.chiffre5.Text = chiffre4b
                    resu.chiffre6.Text = chiffre1h
                    resu.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resu.chiffre5.Text = chiffre4b
                        resu.chiffre6.Text = chiffre1h
                    Else
                        resu.chiffre5.Text = chiffre1h
                        resu.chiffre6.Text = chiffre4b
                    End If
                    resu.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resu.chiffre5.Text = chiffre4b
                        resu.chiffre6.Text = chiffre1h
                    Else
                        resu.chiffre5.Text = chiffre1h
                        resu.chiffre6.Text = chiffre4b
                    End If
                    resu.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resu.chiffre5.Text = chiffre4b
                        resu.chiffre6.Text = chiffre1h
                    Else
                        resu.chiffre5.Text = chiffre1h
                        resu.chiffre6.Text = chiffre4b
                    End If
                    resu.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" and their result box is disabled, so only the rows
            ' actually formed can take an answer.
            If trd1 = 0 Then
                resu.chiffre3.Text = "/"
                resu.chiffre4.Text = "/"
                resu.resultat2.Text = "/"
                resu.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resu.chiffre5.Text = "/"
                resu.chiffre6.Text = "/"
                resu.resultat3.Text = "/"
                resu.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the sole row in use.
            If trd1 = 0 And trh1 = 0 Then
                resu.total.Text = "/"
                resu.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's number labels get a multiplier prefix.
            ' For example, nombrechiffre 3 gives "3 x". The m labels of unused rows are left as
            ' they are.
            If chiffremultiple = 1 Then
                resu.m1.Text = nombrechiffre & " x"
                resu.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    resu.m3.Text = nombrechiffre & " x"
                    resu.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resu.m5.Text = nombrechiffre & " x"
                    resu.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '*************************************************************************

        If trg1 = 0 Then
            ' Pass 2 runs only if pass 1 found no anchor. It mirrors pass 1 with the sides
            ' swapped: the anchor lies to the right and this piece lands 30 px left of it.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate's g side faces this piece's right edge here, so
                                ' couleur 2 or 4 is required below.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is ctrl.Left - 30. With the candidate at Left
                                ' 130 the target is 100, and a drop at 95 gives -5 and is within
                                ' range.
                                If triangle26_4.Top - ctrl.Top <= 10 And triangle26_4.Top - ctrl.Top >= -10 And triangle26_4.Left - (ctrl.Left - 30) <= 10 And triangle26_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_4.Top = ctrl.Top
                                        triangle26_4.Left = ctrl.Left - 30
                                        triangle26_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass and is never cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            ' This looks for a placed piece exactly 30 px to the left. Its d side is compared and
            ' it fills row 2 against chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_4.Left - 30 = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left
                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If

            ' The upper-neighbour check is the same as in pass 1, 53 px higher at the same Left,
            ' and it reuses chiffre4b and the row 3 labels.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle26_4.Top - 53 = ctrl3.Top And triangle26_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left
                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If

            ' This is the same exact-overlap guard as in pass 1. It runs whether or not pass 2
            ' anchored, so it can still end the handler before pass 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.Name <> "triangle26_4" Then
                                    triangle26_4.Enabled = True
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    triangle26_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next

            ' The pairings here are: row 1 chiffre2g with chiffre1d, row 2 chiffre3d with
            ' chiffre1g, and row 3 chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim resu As New calculseul
                resu.Show()
                If operation = 1 Then
                    resu.chiffre1.Text = chiffre2g
                    resu.chiffre2.Text = chiffre1d
                    resu.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resu.chiffre1.Text = chiffre2g
                        resu.chiffre2.Text = chiffre1d
                    Else
                        resu.chiffre1.Text = chiffre1d
                        resu.chiffre2.Text = chiffre2g
                    End If
                    resu.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        resu.chiffre1.Text = chiffre2g
                        resu.chiffre2.Text = chiffre1d
                    Else
                        resu.chiffre1.Text = chiffre1d
                        resu.chiffre2.Text = chiffre2g
                    End If
                    resu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resu.chiffre1.Text = chiffre2g
                        resu.chiffre2.Text = chiffre1d
                    Else
                        resu.chiffre1.Text = chiffre1d
                        resu.chiffre2.Text = chiffre2g
                    End If
                    resu.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        resu.chiffre3.Text = chiffre3d
                        resu.chiffre4.Text = chiffre1g
                        resu.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resu.chiffre3.Text = chiffre3d
                            resu.chiffre4.Text = chiffre1g
                        Else
                            resu.chiffre3.Text = chiffre1g
                            resu.chiffre4.Text = chiffre3d
                        End If
                        resu.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resu.chiffre3.Text = chiffre3d
                            resu.chiffre4.Text = chiffre1g
                        Else
                            resu.chiffre3.Text = chiffre1g
                            resu.chiffre4.Text = chiffre3d
                        End If
                        resu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resu.chiffre3.Text = chiffre3d
                            resu.chiffre4.Text = chiffre1g
                        Else
                            resu.chiffre3.Text = chiffre1g
                            resu.chiffre4.Text = chiffre3d
                        End If
                        resu.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        resu.chiffre5.Text = chiffre4b
                        resu.chiffre6.Text = chiffre1h
                        resu.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resu.chiffre5.Text = chiffre4b
                            resu.chiffre6.Text = chiffre1h
                        Else
                            resu.chiffre5.Text = chiffre1h
                            resu.chiffre6.Text = chiffre4b
                        End If
                        resu.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resu.chiffre5.Text = chiffre4b
                            resu.chiffre6.Text = chiffre1h
                        Else
                            resu.chiffre5.Text = chiffre1h
                            resu.chiffre6.Text = chiffre4b
                        End If
                        resu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resu.chiffre5.Text = chiffre4b
                            resu.chiffre6.Text = chiffre1h
                        Else
                            resu.chiffre5.Text = chiffre1h
                            resu.chiffre6.Text = chiffre4b
                        End If
                        resu.signe3.Text = ":"
                    End If
                End If


                ' The "/" filler and disabling work as in pass 1 but are keyed on trd2 and trh2.
                If trd2 = 0 Then
                    resu.chiffre3.Text = "/"
                    resu.chiffre4.Text = "/"
                    resu.resultat2.Text = "/"
                    resu.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    resu.chiffre5.Text = "/"
                    resu.chiffre6.Text = "/"
                    resu.resultat3.Text = "/"
                    resu.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resu.total.Text = "/"
                    resu.total.Enabled = False
                End If
                ' The multiplier labels follow the pass 2 flags.
                If chiffremultiple = 1 Then
                    resu.m1.Text = nombrechiffre & " x"
                    resu.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resu.m3.Text = nombrechiffre & " x"
                        resu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resu.m5.Text = nombrechiffre & " x"
                        resu.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '**************************************************************************************
        If trg1 = 0 And trg2 = 0 Then
            ' Pass 3 runs only when neither side anchor was found. It anchors to a placed piece
            ' above, and this piece lands 53 px below it.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The expected Top is ctrl.Top + 53. With the candidate at Top
                                ' 200, a drop at 260 gives 260 - 200 - 53 = 7 and is in range, and
                                ' Left must be within ±10 of ctrl.Left.
                                If triangle26_4.Top - ctrl.Top - 53 <= 10 And triangle26_4.Top - ctrl.Top - 53 >= -10 And triangle26_4.Left - ctrl.Left <= 10 And triangle26_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly one row step, 53 px,
                                        ' below the anchor, so the neighbour checks that follow
                                        ' can use exact coordinates.
                                        triangle26_4.Top = ctrl.Top + 53
                                        triangle26_4.Left = ctrl.Left
                                        triangle26_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            ' This looks for a placed piece exactly 30 px to the left with a d side of couleur 3
            ' or 4. It fills row 2 against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_4.Left - 30 = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left
                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If

            ' In this pass row 3 holds a right-hand neighbour, not one above. It compares a piece
            ' exactly 30 px right by its g side and pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle26_4.Left + 30 = ctrl3.Left And triangle26_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left
                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If

            ' This overlap guard runs again at the position reached in pass 3. Because pass 3 only
            ' runs when passes 1 and 2 found nothing, this is the last chance to reject before the
            ' exercise opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.Name <> "triangle26_4" Then
                                    triangle26_4.Enabled = True
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    triangle26_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next

            ' The pairings here are: row 1 chiffre2b with chiffre1h, row 2 chiffre3d with
            ' chiffre1g, and row 3 chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim resu As New calculseul
                resu.Show()
                If operation = 1 Then
                    resu.chiffre1.Text = chiffre2b
                    resu.chiffre2.Text = chiffre1h
                    resu.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resu.chiffre1.Text = chiffre2b
                        resu.chiffre2.Text = chiffre1h
                    Else
                        resu.chiffre1.Text = chiffre1h
                        resu.chiffre2.Text = chiffre2b
                    End If
                    resu.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resu.chiffre1.Text = chiffre2b
                        resu.chiffre2.Text = chiffre1h
                    Else
                        resu.chiffre1.Text = chiffre1h
                        resu.chiffre2.Text = chiffre2b
                    End If
                    resu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resu.chiffre1.Text = chiffre2b
                        resu.chiffre2.Text = chiffre1h
                    Else
                        resu.chiffre1.Text = chiffre1h
                        resu.chiffre2.Text = chiffre2b
                    End If
                    resu.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        resu.chiffre3.Text = chiffre3d
                        resu.chiffre4.Text = chiffre1g
                        resu.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resu.chiffre3.Text = chiffre3d
                            resu.chiffre4.Text = chiffre1g
                        Else
                            resu.chiffre3.Text = chiffre1g
                            resu.chiffre4.Text = chiffre3d
                        End If
                        resu.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resu.chiffre3.Text = chiffre3d
                            resu.chiffre4.Text = chiffre1g
                        Else
                            resu.chiffre3.Text = chiffre1g
                            resu.chiffre4.Text = chiffre3d
                        End If
                        resu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resu.chiffre3.Text = chiffre3d
                            resu.chiffre4.Text = chiffre1g
                        Else
                            resu.chiffre3.Text = chiffre1g
                            resu.chiffre4.Text = chiffre3d
                        End If
                        resu.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        resu.chiffre5.Text = chiffre4g
                        resu.chiffre6.Text = chiffre1d
                        resu.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resu.chiffre5.Text = chiffre4g
                            resu.chiffre6.Text = chiffre1d
                        Else
                            resu.chiffre5.Text = chiffre1d
                            resu.chiffre6.Text = chiffre4g
                        End If
                        resu.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resu.chiffre5.Text = chiffre4g
                            resu.chiffre6.Text = chiffre1d
                        Else
                            resu.chiffre5.Text = chiffre1d
                            resu.chiffre6.Text = chiffre4g
                        End If
                        resu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resu.chiffre5.Text = chiffre4g
                            resu.chiffre6.Text = chiffre1d
                        Else
                            resu.chiffre5.Text = chiffre1d
                            resu.chiffre6.Text = chiffre4g
                        End If
                        resu.signe3.Text = ":"
                    End If
                End If

                ' The "/" filler and the disabled result boxes are keyed on trd3 and trh3 for this
                ' pass.
                If trd3 = 0 Then
                    resu.chiffre3.Text = "/"
                    resu.chiffre4.Text = "/"
                    resu.resultat2.Text = "/"
                    resu.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resu.chiffre5.Text = "/"
                    resu.chiffre6.Text = "/"
                    resu.resultat3.Text = "/"
                    resu.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resu.total.Text = "/"
                    resu.total.Enabled = False
                End If
                ' The multiplier labels are set for row 1 and for whichever of rows 2 and 3 pass 3
                ' filled.
                If chiffremultiple = 1 Then
                    resu.m1.Text = nombrechiffre & " x"
                    resu.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resu.m3.Text = nombrechiffre & " x"
                        resu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resu.m5.Text = nombrechiffre & " x"
                        resu.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' With no anchor from any pass, the piece returns to triangle26_1's position. It was never
        ' disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_4.Top = triangle26_1.Top
            triangle26_4.Left = triangle26_1.Left
        End If


        ' The counter rises by one for each anchored drop, however many rows the exercise has.
        ' Rejected drops left through Exit Sub earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
