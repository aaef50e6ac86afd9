' Handles the mouse release on the triangle61_2 piece of Panel1. A right click swaps it for
' triangle61_3. Otherwise the handler tries three ways to attach the piece to an already placed
' piece (placed pieces have Enabled = False): to the right of one, to the left of one, or below
' one. For each way it checks the edge colour code of the touching piece through couleur1,
' couleur_triangle and couleur, and reads its edge number through chiffre, chiffrage and
' chiffred/chiffreg/chiffreb. Each matched edge is paired with this piece's own edge number, and
' the pairs are shown as an exercise in a new calculseul window according to operation. A bad fit
' sends the piece back to triangle61_1's position, and a good one increments compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' All the state used here (the tr* flags, chiffre* values, couleur, operation,
    ''' compteurtriangle) lives in form fields shared with other handlers. Control returns early
    ''' through Exit Sub on every rejected placement, so the exercise window and the counter are
    ''' reached only after all checks pass.
    ''' </summary>
    Private Sub triangle61_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_2.MouseUpEvent

        ' Right button (value 2) hides this piece and shows triangle61_3 on top in its place.
        ' The handler leaves here, so the rest of the method does not run for triangle61_2.
        If e.button = 2 Then
            triangle61_2.Visible = False
            triangle61_3.Visible = True
            triangle61_3.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears the drag flag; other buttons reach this point with
        ' _mouseDown left as it was.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        ' The nine flags must be cleared on every drop because they are fields and would otherwise
        ' keep the previous drop's matches. Digits 1, 2 and 3 belong to the three attachment
        ' attempts; trg marks the first anchor found, while trd and trh mark the two extra
        ' neighbours of that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge numbers of this piece: 5 on the left (g) edge, 6 on the right (d) edge and 1
        ' on the top (h) edge. Each is later paired with the number on the touching edge of a
        ' neighbour.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 1

        ' First attempt: look for a placed piece that this one sits just to the right of. Only odd
        ' suffixes 1, 3 and 5 are tried, so 61 x 3 = 183 names are each matched against every
        ' control in Panel1.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 this gives "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height test accepts a
                        ' drop only when the piece's Top is above socle1.Top minus one piece
                        ' height.
                        If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", and a
                            ' length of 12 takes the rest of the name, so "triangle12_3" gives
                            ' "coul12_3d", the name of that piece's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs with couleur1 set, and couleur is tested
                            ' afterwards; it runs for every placed odd piece, even those far from
                            ' the drop point.
                            couleur_triangle()
                            ' The piece's Top must be within 10 px of the anchor's Top, and its
                            ' Left within 10 px of anchor Left + 30. Example: anchor at Left 100,
                            ' Top 200, drop at Left 135, Top 195 gives 135 - 130 = 5 and 195 - 200
                            ' = -5, both within range.
                            If triangle61_2.Top - ctrl.Top <= 10 And triangle61_2.Top - ctrl.Top >= -10 And (triangle61_2.Left - (ctrl.Left + 30)) <= 10 And (triangle61_2.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only codes 2 and 4 are accepted for the anchor's right edge.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre naming the same edge, and
                                    ' the number is then read from chiffred and kept in chiffre2d
                                    ' for the first operand pair.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' checks below compare positions with plain equality.
                                    triangle61_2.Top = ctrl.Top
                                    triangle61_2.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same rule used to
                                    ' recognise anchors.
                                    triangle61_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece is near an anchor whose edge code is not accepted.
                                    ' It goes back to triangle61_1's position and the handler
                                    ' stops, so no other attempt runs and the counter stays
                                    ' unchanged.
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, check for a placed piece directly to its right whose left edge
        ' touches this piece's right edge.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix names the neighbour's left edge, which faces this
                                ' piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match: the neighbour's Left is this piece's Left + 30 and
                                ' both have the same Top.
                                If triangle61_2.Left + 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                    ' Only codes 3 and 4 fit on the neighbour's left edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g later pairs with this piece's right edge value
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection has to re-enable the piece, because the snap
                                        ' above disabled it; no window is opened.
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        triangle61_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Then check for a placed piece exactly 53 px above, whose bottom edge touches this
        ' piece's top edge.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 is the vertical step between stacked pieces throughout this
                                ' handler; the neighbour's Left must equal this piece's Left.
                                If triangle61_2.Top - 53 = ctrl3.Top And triangle61_2.Left = ctrl3.Left Then
                                    ' Any of codes 1 to 4 is accepted on a bottom edge; any other
                                    ' value rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b later pairs with this piece's top edge value
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        triangle61_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'triangle61_2_2
        For h = 1 To 61 Step 1
            ' Overlap check over the even suffixes 2, 4 and 6. It runs whether or not the first
            ' attempt snapped, and rejects the drop if another placed piece already has exactly
            ' this position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' The name test excludes this piece itself, which is disabled after a
                            ' snap and always matches its own position.
                            If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                triangle61_2.Enabled = True
                                triangle61_2.Top = triangle61_1.Top
                                triangle61_2.Left = triangle61_1.Left
                                triangle61_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The exercise window is shown only when the first attempt found its anchor. A new
        ' calculseul form is created for every successful drop and is not kept in a field.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()


            ' operation selects the arithmetic: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves row 1's numbers and sign unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts the larger number first. Example: chiffre2d = 3 against
                    ' chiffre1g = 5 fails 3 > 5, so the row reads 5 - 3. Equal values also take
                    ' the Else branch.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() +
                        ' 1) is 1 or 2. Example: Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g
                        ' first.
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also puts the larger number first, using the same
                            ' comparison as subtraction.
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row 2 is filled only if the right neighbour matched. It pairs that neighbour's left
            ' edge number chiffre3g with this piece's right edge 6.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre3g = 9 against 6 gives 9 - 6 (or 9 : 6 for division).
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 - 1 + 1) * Rnd() + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul1.chiffre3.Text = chiffre3g
                                    calculseul1.chiffre4.Text = chiffre1d
                                Else
                                    calculseul1.chiffre3.Text = chiffre1d
                                    calculseul1.chiffre4.Text = chiffre3g
                                End If
                                calculseul1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Row 3 pairs the upper neighbour's bottom edge number chiffre4b with this piece's top
            ' edge 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        ' With chiffre1h fixed at 1, only a chiffre4b of 1 or less puts 1 first.
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 - 1 + 1) * Rnd() + 1)
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculseul1.chiffre5.Text = chiffre4b
                                    calculseul1.chiffre6.Text = chiffre1h
                                Else
                                    calculseul1.chiffre5.Text = chiffre1h
                                    calculseul1.chiffre6.Text = chiffre4b
                                End If
                                calculseul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Rows without a matched neighbour show "/" and disable their result box, so only the
            ' filled rows can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when neither extra row exists, leaving row 1 alone.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used row's operand labels are prefixed with
            ' nombrechiffre and " x". Row 1 is always used; rows 2 and 3 follow their flags.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second attempt, tried only when the first found no anchor: look for a placed piece that
        ' this one sits just to the left of.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same rule as the first attempt: the anchor must be
                            ' placed, and the drop must be above the base line minus one piece
                            ' height.
                            If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's left edge ("g") faces this piece's right edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target Left is anchor Left - 30. Example: anchor Left 100
                                ' gives target 70, and a drop at 78 gives 78 - 70 = 8, which is
                                ' within tolerance.
                                If triangle61_2.Top - ctrl.Top <= 10 And triangle61_2.Top - ctrl.Top >= -10 And triangle61_2.Left - (ctrl.Left - 30) <= 10 And triangle61_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 3 and 4 are accepted on the anchor's left edge, the
                                    ' same set the first attempt uses for left edges.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g later pairs with this piece's right edge value
                                        ' chiffre1d = 6.
                                        chiffre2g = chiffreg
                                        triangle61_2.Top = ctrl.Top
                                        triangle61_2.Left = ctrl.Left - 30
                                        triangle61_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Then check for a placed piece exactly 30 px to the left, whose right edge ("d")
            ' touches this piece's left edge.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_2.Left - 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                        ' Right edges accept codes 2 and 4, as in the first
                                        ' attempt.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d pairs with this piece's left edge value
                                            ' chiffre1g = 5.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece was disabled by the snap, so the rejection
                                            ' re-enables it before returning it to triangle61_1's
                                            ' position.
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper-neighbour check is the same as in the first attempt and also stores its
            ' value in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' This is the same 53 px vertical step and equal Left used
                                    ' above.
                                    If triangle61_2.Top - 53 = ctrl3.Top And triangle61_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is shared with the first attempt; only one
                                            ' attempt can snap per drop, so the value always
                                            ' belongs to the current one.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle61_2_2
            For h = 1 To 61 Step 1
                ' This overlap check only runs when the first attempt did not snap, and it rejects
                ' the drop if another even-suffixed placed piece has this exact position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                ' The piece's own name is excluded for the same reason as in the
                                ' first attempt.
                                If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                    triangle61_2.Enabled = True
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    triangle61_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Builds the exercise for a left-of-anchor placement, with the same operation rules as
            ' the first window.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    ' Row 1 pairs the anchor's left edge number with this piece's right edge 6.
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2g = 4 against chiffre1d = 6 fails 4 > 6, so the row
                        ' reads 6 - 4.
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else
                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' The random order for multiplication is redrawn for each row, so rows
                            ' of one window can differ.
                            mul = Int((2 - 1 + 1) * Rnd() + 1)
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else
                                calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 pairs the left neighbour's right edge number chiffre3d with this piece's
                ' left edge 5.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else
                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 - 1 + 1) * Rnd() + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul2.chiffre3.Text = chiffre3d
                                        calculseul2.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul2.chiffre3.Text = chiffre1g
                                        calculseul2.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row 3 pairs the upper neighbour's bottom edge with this piece's top edge 1, the
                ' same as row 3 of the first window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul2.chiffre5.Text = chiffre4b
                                calculseul2.chiffre6.Text = chiffre1h
                            Else
                                calculseul2.chiffre5.Text = chiffre1h
                                calculseul2.chiffre6.Text = chiffre4b
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 - 1 + 1) * Rnd() + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4b
                                    calculseul2.chiffre6.Text = chiffre1h
                                Else
                                    calculseul2.chiffre5.Text = chiffre1h
                                    calculseul2.chiffre6.Text = chiffre4b
                                End If
                                calculseul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculseul2.chiffre5.Text = chiffre4b
                                        calculseul2.chiffre6.Text = chiffre1h
                                    Else
                                        calculseul2.chiffre5.Text = chiffre1h
                                        calculseul2.chiffre6.Text = chiffre4b
                                    End If
                                    calculseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Unused rows are marked with "/" and locked, the same as for the first window.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                ' The total box is disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If


                ' Labels m3 to m6 are set only for rows that have a neighbour, so locked rows keep
                ' their labels unchanged.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, tried only when neither side attachment snapped: look for a placed piece
        ' directly above, so that this piece hangs below it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's bottom edge ("b") faces this piece's top edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target Top is anchor Top + 53 with the same Left. Example:
                                ' anchor Top 200 and drop Top 260 give 260 - 200 - 53 = 7, which
                                ' is within the 10 px tolerance.
                                If triangle61_2.Top - ctrl.Top - 53 <= 10 And triangle61_2.Top - ctrl.Top - 53 >= -10 And (triangle61_2.Left - ctrl.Left) <= 10 And (triangle61_2.Left - ctrl.Left) >= -10 Then
                                    ' As for every bottom edge, codes 1 to 4 are all accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b later pairs with this piece's top edge value
                                        ' chiffre1h = 1.
                                        chiffre2b = chiffreb
                                        ' This snaps the piece exactly one row step below the
                                        ' anchor.
                                        triangle61_2.Top = ctrl.Top + 53
                                        triangle61_2.Left = ctrl.Left
                                        triangle61_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        ' The piece has not been disabled yet on this path, so it
                                        ' is only moved back before the handler stops.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece hanging below, check for a placed piece exactly 30 px to its left;
            ' that piece's right edge must carry code 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_2.Left - 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' This reuses chiffre3d, the field the second attempt
                                            ' uses for its left neighbour. Here trd3 marks the
                                            ' left neighbour.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then check for a placed piece exactly 30 px to the right; that piece's left edge
            ' must carry code 3 or 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_2.Left + 30 = ctrl3.Left And triangle61_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g later pairs with this piece's right edge
                                            ' value chiffre1d. In this attempt trh3 marks the
                                            ' right neighbour, not an upper one.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle61_2_2
            For h = 1 To 61 Step 1
                ' The same overlap check runs for the hanging placement, against even-suffixed
                ' placed pieces at this exact spot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                ' The piece's own name is skipped, since after snapping it is
                                ' disabled at this position.
                                If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                    triangle61_2.Enabled = True
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    triangle61_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Builds the exercise for a hanging placement, filling rows with the same operation
            ' rules as the other windows.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()


                If operation = 1 Then
                    ' Row 1 pairs the upper anchor's bottom edge number with this piece's top edge
                    ' 1.
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2b = 7 against 1 gives 7 - 1, or 7 : 1 for division.
                        If chiffre2b > chiffre1h Then
                            calculseul3.chiffre1.Text = chiffre2b
                            calculseul3.chiffre2.Text = chiffre1h
                        Else
                            calculseul3.chiffre1.Text = chiffre1h
                            calculseul3.chiffre2.Text = chiffre2b
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 - 1 + 1) * Rnd() + 1)
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2b
                                calculseul3.chiffre2.Text = chiffre1h
                            Else
                                calculseul3.chiffre1.Text = chiffre1h
                                calculseul3.chiffre2.Text = chiffre2b
                            End If
                            calculseul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul3.chiffre1.Text = chiffre2b
                                    calculseul3.chiffre2.Text = chiffre1h
                                Else
                                    calculseul3.chiffre1.Text = chiffre1h
                                    calculseul3.chiffre2.Text = chiffre2b
                                End If
                                calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 pairs the left neighbour's right edge number chiffre3d with this piece's
                ' left edge 5.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else
                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 - 1 + 1) * Rnd() + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul3.chiffre3.Text = chiffre3d
                                        calculseul3.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul3.chiffre3.Text = chiffre1g
                                        calculseul3.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row 3 pairs the right neighbour's left edge number chiffre4g with this piece's
                ' right edge 6.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            ' Example: chiffre4g = 6 equals chiffre1d, so the Else branch lists
                            ' chiffre1d first and the row reads 6 - 6.
                            If chiffre4g > chiffre1d Then
                                calculseul3.chiffre5.Text = chiffre4g
                                calculseul3.chiffre6.Text = chiffre1d
                            Else
                                calculseul3.chiffre5.Text = chiffre1d
                                calculseul3.chiffre6.Text = chiffre4g
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 - 1 + 1) * Rnd() + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4g
                                    calculseul3.chiffre6.Text = chiffre1d
                                Else
                                    calculseul3.chiffre5.Text = chiffre1d
                                    calculseul3.chiffre6.Text = chiffre4g
                                End If
                                calculseul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul3.chiffre5.Text = chiffre4g
                                        calculseul3.chiffre6.Text = chiffre1d
                                    Else
                                        calculseul3.chiffre5.Text = chiffre1d
                                        calculseul3.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' A missing left neighbour blanks and locks row 2.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                ' A missing right neighbour blanks and locks row 3.
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                ' The multiple prefix follows the same rules as the other two windows.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt found an anchor, so the piece is sent back to triangle61_1's position.
        ' Near-miss rejections never reach here because they leave through Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_2.Top = triangle61_1.Top
            triangle61_2.Left = triangle61_1.Left
        End If

        ' The counter goes up once per drop that snapped and passed every neighbour and overlap
        ' check. Only one trg flag can be 1, since the later attempts run only when the earlier
        ' ones did not snap.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
