' Handles the release of the draggable piece triangle48_4 in Panel1 and tries to snap it beside or
' below a piece already fixed on the board. Three placement attempts run in turn: to the right of,
' to the left of, then below a disabled odd-numbered triangle. Each attempt checks edge colours
' through couleur_triangle and reads edge numbers through chiffrage, both driven by form-level
' fields set just before each call. A colour mismatch, or an overlap with a fixed even-numbered
' triangle, sends the piece back to triangle48_1's position. On success a calculseul window opens
' with one operation per touching edge, and compteurtriangle counts the placement.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release of triangle48_4. The outcome depends only on where the piece is at
    ''' release and on the Enabled state of the other triangles in Panel1: a disabled triangle is
    ''' treated as already fixed, and the piece disables itself once it snaps. The three attempts
    ''' share the form's tr flags and chiffre fields. The second attempt runs only when the first
    ''' did not snap, and the third only when neither did.
    ''' </summary>
    Private Sub triangle48_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_4.MouseUpEvent
        ' A right-button release hides this piece and brings triangle48_5 to the front. The snap
        ' logic below does not run.
        If e.button = 2 Then
            triangle48_4.Visible = False
            triangle48_5.Visible = True
            triangle48_5.BringToFront()
            Exit Sub
        End If
        ' A left release clears _mouseDown. Any other button besides the right one, which is
        ' handled above, falls through to the snap logic with the flag left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tr flags are form fields, not locals, so they keep their values from the previous
        ' release. Zeroing them here stops an earlier drop from making this one look snapped. trg
        ' marks the anchor match of attempt 1, 2 or 3, and trd and trh mark the two further
        ' neighbours checked in that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers this piece carries on its g, d and h sides. In the calculseul
        ' window each is paired with the number read from the neighbour's facing edge: chiffre1g
        ' with a d edge, chiffre1d with a g edge and chiffre1h with a b edge.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 4
        ' Attempt 1 places the piece to the right of a fixed triangle. Only odd-numbered triangles
        ' are tried (numbers 1 to 61, suffix 1, 3 or 5). For each generated name, every control in
        ' Panel1 is scanned for a match, so names with no control behind them simply find nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only fixed (disabled) triangles can anchor a drop, and only while the
                        ' piece sits higher than socle1's top by at least the height of
                        ' triangle1_1. A lower drop finds no anchor, and if no attempt snaps it
                        ' ends back at triangle48_1's position.
                        If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight characters of "triangle" and
                            ' keeps the rest, so triangle12_3 gives coul12_3d. The length 12 only
                            ' has to cover the longest suffix, such as 61_5.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called once couleur1 holds the edge name, and
                            ' couleur is read right after it, so couleur1 must be set first.
                            couleur_triangle()
                            ' Each axis may be off by up to 10 pixels from the slot 30 pixels
                            ' right of the anchor. With the anchor at Top 200 and Left 200, a
                            ' release at Top 205 and Left 236 gives differences 5 and 6, so the
                            ' piece snaps to Top 200, Left 230. A release at Left 245 gives 15 and
                            ' is ignored.
                            If triangle48_4.Top - ctrl.Top <= 10 And triangle48_4.Top - ctrl.Top >= -10 And triangle48_4.Left - (ctrl.Left + 30) <= 10 And triangle48_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must have colour 3 or 4. Any other colour
                                ' rejects the drop immediately, even if a triangle later in the
                                ' scan would have matched.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage is driven the same way: chiffre names the edge,
                                    ' and the value is taken from chiffred right after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece takes the anchor's Top and a Left 30 pixels
                                    ' further right, so the exact-equality neighbour tests that
                                    ' follow line up without tolerance.
                                    triangle48_4.Top = ctrl.Top
                                    triangle48_4.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the same state this handler
                                    ' treats as fixed for other triangles. Every rejection after
                                    ' this point in the attempt re-enables it.
                                    triangle48_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a wrong colour the piece returns to triangle48_1's
                                    ' position and the handler ends, so both the counter and the
                                    ' calculseul window are skipped.
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' With the piece aligned, the right-hand neighbour must sit exactly 30 pixels to the right
        ' on the same Top. Its g edge faces this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_4.Left + 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                    ' Colours 1 to 4 all pass here, so only a value outside that
                                    ' range rejects the drop and undoes the snap.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the window's
                                        ' second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        triangle48_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The neighbour above must sit exactly 53 pixels higher on the same Left, and its b edge
        ' must have colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle48_4.Top - 53 = ctrl3.Top And triangle48_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is filled by attempts 1 and 2 alike and is
                                        ' paired with chiffre1h in both.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        triangle48_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap test on even-numbered triangles (suffix 2, 4 or 6): if a fixed one sits exactly
        ' where the piece now is, the drop is cancelled. triangle48_4 is itself even-numbered and,
        ' once snapped, disabled at its own position, so its name must be excluded or it would
        ' always match.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then
                                triangle48_4.Enabled = True
                                triangle48_4.Top = triangle48_1.Top
                                triangle48_4.Left = triangle48_1.Left
                                triangle48_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Only a snapped drop opens the calculseul window. Each release creates a new instance,
        ' and its fields are filled after Show.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign. Row one pairs the anchor's d number with chiffre1g.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d = 3 and chiffre1g = 7,
                ' the test 3 > 7 fails and the window shows 7 - 3. Equal values take the Else
                ' branch, where the order makes no difference to the display.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd returns a value in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2. For example, Rnd = 0.6 gives 2.2, so mul =
                ' 2 and chiffre1g comes first. Randomize reseeds from the system timer before each
                ' draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so the first
                ' operand is never the smaller of the two.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found, pairing its g
            ' number with chiffre1d.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the b number of the neighbour above with chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row without a neighbour shows slashes and has its result box disabled, so only
            ' rows that really touch another triangle can be answered.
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
            ' When only the anchor row is present, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by " x". m1 and m2 are set whenever this branch runs, because row one is
            ' always filled here; m3 to m6 are set only for rows that have a neighbour.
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
        '**************************************************
        If trg1 = 0 Then
            ' Attempt 2 runs only if attempt 1 did not snap, and places the piece to the left of a
            ' fixed triangle. The release must be within 10 pixels of the slot 30 pixels left of
            ' the anchor, and the anchor's g edge must have colour 1 to 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_4.Top - ctrl.Top <= 10 And triangle48_4.Top - ctrl.Top >= -10 And triangle48_4.Left - (ctrl.Left - 30) <= 10 And triangle48_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g receives the anchor's g number for row one,
                                        ' and gauche is set to 1 on this path.
                                        chiffre2g = chiffreg
                                        triangle48_4.Top = ctrl.Top
                                        triangle48_4.Left = ctrl.Left - 30
                                        triangle48_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left-hand neighbour must sit exactly 30 pixels further left on the same Top,
            ' with d colour 3 or 4. Its number is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_4.Left - 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour-above rule is the same as in attempt 1: 53 pixels up, same Left, b
            ' colour 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle48_4.Top - 53 = ctrl3.Top And triangle48_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as attempt 1. It runs whether or not attempt 2 snapped, so an
            ' unsnapped piece dropped exactly onto a fixed even-numbered triangle is also sent
            ' back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then
                                    triangle48_4.Enabled = True
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    triangle48_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Filling mirrors attempt 1 with the sides swapped. Row one pairs the anchor's g
            ' number with chiffre1d, row two the left neighbour's d number with chiffre1g, and row
            ' three the b number above with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre2g = 9 and chiffre1d = 2, the test 9 > 2 holds and the window
                    ' shows 9 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Any missing neighbour row is blanked with slashes and disabled, as in attempt 1.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '**************************************************
        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only if neither side placement snapped, and puts the piece under a
            ' fixed triangle. The release must be within 10 pixels of the point 53 pixels below
            ' the anchor on the same Left, and the anchor's b edge must have colour 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Anchor at Top 100, Left 60 and release at Top 160, Left 55: 160
                                ' - 100 - 53 = 7 and 55 - 60 = -5, both in range, so the piece
                                ' snaps to Top 153 and Left 60.
                                If triangle48_4.Top - ctrl.Top - 53 <= 10 And triangle48_4.Top - ctrl.Top - 53 >= -10 And triangle48_4.Left - ctrl.Left <= 10 And triangle48_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle48_4.Top = ctrl.Top + 53
                                        triangle48_4.Left = ctrl.Left
                                        triangle48_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping below, neighbours are checked on both sides at the same Top. No
            ' neighbour above is checked, since the anchor occupies that place.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour sits exactly 30 pixels left and needs d
                                    ' colour 3 or 4. Its number goes to chiffre3d, paired with
                                    ' chiffre1g.
                                    If triangle48_4.Left - 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this attempt trh3 and chiffre4g stand for the right-hand neighbour, so row three
            ' holds a g number paired with chiffre1d rather than a b/h pair.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour sits exactly 30 pixels right with g
                                    ' colour 1 to 4; otherwise the snap is undone.
                                    If triangle48_4.Left + 30 = ctrl3.Left And triangle48_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated for the position reached by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then
                                    triangle48_4.Enabled = True
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    triangle48_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row one pairs the anchor's b number with chiffre1h, the piece's h side.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' With chiffre4g = 5 and chiffre1d = 2 under subtraction, 5 > 2 holds and row
                ' three reads 5 - 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If
                ' Rows without a neighbour are blanked and disabled the same way as in the other
                ' attempts.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Nothing snapped in any attempt, which includes drops below the height guard, so the
        ' piece returns to triangle48_1's position. It was never disabled on this path, so Enabled
        ' is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_4.Top = triangle48_1.Top
            triangle48_4.Left = triangle48_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows it in compteur.
        ' Rejected drops leave through Exit Sub earlier and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
