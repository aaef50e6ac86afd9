' Handles the release of the draggable piece triangle49_2 on the board in Panel1. A right release
' swaps it for triangle49_3; any other release tries to snap it onto the grid next to an already
' placed piece, then opens a calculseul exercise built from the numbers on the touching edges.
' Three tries run in order: to the right of a placed piece, to its left, then below it, each later
' try only if the earlier ones did not snap. Each try checks the new spot's neighbours and
' overlaps, and every rejection moves the piece back to triangle49_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle49_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_2.MouseUpEvent
        ' Each of these forms is created only by its own try, and at most one try can snap per
        ' release, so one release opens at most one form. The references are local, so this
        ' handler keeps no hold on the forms after it ends.
        Dim calculseul1, calculseul2, Calculseul3 As calculseul

        ' The handler leaves here, so the placement checks below do not run after a right release.
        If e.button = 2 Then
            ' Right release: triangle49_3 takes the piece's place on screen, and BringToFront
            ' draws it above the other controls of the panel.
            triangle49_2.Visible = False
            triangle49_3.Visible = True
            triangle49_3.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears the drag flag. A middle release, or any button value other
        ' than 1 and 2, still runs all the placement logic below and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These nine flags are not declared in this handler, and later blocks test them for 0 as
        ' well as 1, so they must be cleared on every release. trg1 to trg3 record which try
        ' snapped; the trd and trh flags of each try record whether a second or third row of the
        ' exercise was found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own fixed numbers. In every try, chiffre1g is paired with a number
        ' from a piece 30 pixels to its left, chiffre1d with a piece 30 pixels to its right, and
        ' chiffre1h with a piece 53 pixels above.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 2

        ' Try 1 joins the piece to the right side of a placed piece. Names are built as
        ' triangle<a>_<b> with a from 1 to 61 and b in 1, 3, 5, so only odd-numbered pieces are
        ' candidates. Each name is matched by walking every control of Panel1, which gives 183
        ' full passes over the panel per scan.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed; this handler disables triangle49_2
                        ' itself when it snaps. A snap is allowed only while the piece's Top is
                        ' above socle1's Top by more than triangle1_1's height. Dropped lower, no
                        ' try can snap, and the piece ends back at triangle49_1's position.
                        If ctrl.Enabled = False And triangle49_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", and 12
                            ' only caps the length, so triangle12_3 gives coul12_3d. The code sets
                            ' couleur1 right before each couleur_triangle call and tests couleur
                            ' right after it, so that order must be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the drop is accepted when triangle49_2 is within 10
                            ' pixels, either way, of the spot 30 pixels right of the placed piece
                            ' and level with it. For a placed piece at Left 200, Top 100, a drop
                            ' at Left 236, Top 95 gives 236 - 230 = 6 and 95 - 100 = -5, so it
                            ' snaps to Left 230, Top 100.
                            If (triangle49_2.Top - ctrl.Top <= 10) And (triangle49_2.Top - ctrl.Top >= -10) And (triangle49_2.Left - (ctrl.Left + 30) <= 10) And (triangle49_2.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only colour codes 1 and 4 accept a join on this side. Any other
                                ' code for a piece inside the window sends this piece straight
                                ' back and ends the handler, even if a later candidate would have
                                ' accepted it.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre names the same edge as couleur1. chiffrage is called
                                    ' right after it is set, and chiffred is copied into chiffre2d
                                    ' at once, before the neighbour scans call chiffrage again;
                                    ' the exercise form reads the copy.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly on the grid spot. The later
                                    ' neighbour and overlap tests compare positions with plain
                                    ' equality and rely on this. Disabling the piece marks it as
                                    ' placed for any scan that tests Enabled = False.
                                    triangle49_2.Top = ctrl.Top
                                    triangle49_2.Left = ctrl.Left + 30
                                    triangle49_2.Enabled = False
                                    ' The scan goes on after a snap, so the remaining candidates
                                    ' are compared against the new, snapped position.
                                    trg1 = 1


                                Else

                                    ' Colour mismatch: the piece returns to triangle49_1's
                                    ' position. No form is opened and the counter is not raised.
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Right-hand neighbour of the snapped spot: a placed odd-numbered piece exactly 30 pixels
        ' further right on the same Top. Its colour is read from the g edge name, and only codes 3
        ' or 4 fit. A mismatch undoes the snap, enables the piece again and ends the handler.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Here a neighbour counts only if it sits exactly on the grid
                                ' offset; there is no ±10 window, because triangle49_2 has just
                                ' been aligned by the snap.
                                If (triangle49_2.Left + 30 = ctrl2.Left) And (triangle49_2.Top = ctrl2.Top) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the left operand source of the second
                                        ' exercise row and is paired with the piece's own
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If

        ' Piece above: a placed odd-numbered piece whose Top is exactly 53 pixels smaller at the
        ' same Left. Every code from 1 to 4 is accepted, so this side is rejected only when
        ' couleur_triangle leaves a value outside that range.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If (triangle49_2.Top - 53 = ctrl3.Top) And (triangle49_2.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row, paired with chiffre1h.
                                        ' Try 2 reuses the same variable for its own piece above.
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If

        ' Overlap check over even-numbered names, whose second index is 2, 4 or 6. If a placed
        ' even-numbered piece already sits exactly at triangle49_2's position, the drop is undone.
        ' The check runs whether or not try 1 snapped; without a snap it tests the raw drop
        ' position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle49_2 is itself
                            ' even-numbered. Once snapped and disabled, it would match its own
                            ' position and every placement would be rejected.
                            If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                triangle49_2.Enabled = True
                                triangle49_2.Top = triangle49_1.Top
                                triangle49_2.Left = triangle49_1.Left
                                triangle49_2.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next

            Next

        Next

        ' Try 1 passed every check, so a new exercise form is opened and filled. A fresh form is
        ' created on every successful release, and earlier ones are not closed here. Timer2 is
        ' started and valide is set to "1" each time a form opens.
        If trg1 = 1 Then
            calculseul1 = New calculseul()
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation chooses the sign: 1 for "+", 2 for "-", 3 for "x", 4 for ":". For 2 and 4
            ' the larger number goes first, so chiffre2d = 3 against chiffre1g = 8 shows 8 - 3,
            ' and a tie takes the Else branch. For 1 the neighbour's number always comes first.
            ' Any other value leaves the row's operands and sign unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 about equally often. With 1 the neighbour's number comes first; with 2 the
                ' piece's own number does. Randomize reseeds from the system timer before every
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' For ":" the larger operand also comes first, so 2 against 8 is shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row exists only when a right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d and uses the same ordering rules per operation as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then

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

            ' The third row exists only when a piece above was found. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then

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
            ' A row without a neighbour shows "/" in both operand fields and in its answer field.
            ' That answer field is also disabled, so it cannot be filled in.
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
            ' With neither extra row present, the total field is blanked with "/" and disabled
            ' too, which leaves only the first row to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each present row gets the prefix "n x" on both operands,
            ' built from nombrechiffre; a value of 3 gives "3 x". Rows shown as "/" get no prefix
            ' from this handler.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = CStr(nombrechiffre) & " x"
                calculseul1.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = CStr(nombrechiffre) & " x"
                    calculseul1.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = CStr(nombrechiffre) & " x"
                    calculseul1.m6.Text = CStr(nombrechiffre) & " x"
                End If

            End If

        End If


        ' Try 2 runs only when try 1 did not snap. The piece joins the left side of a placed
        ' odd-numbered piece and snaps 30 pixels to its left. The same height limit and ±10 window
        ' apply, but the colour is read from the g edge and only codes 3 or 4 fit.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For a placed piece at Left 200, Top 100, the target Left is 170.
                                ' A drop at Left 165, Top 108 gives -5 and 8, both within ±10, so
                                ' the piece snaps to Left 170, Top 100.
                                If (triangle49_2.Top - ctrl.Top <= 10) And (triangle49_2.Top - ctrl.Top >= -10) And (triangle49_2.Left - (ctrl.Left - 30) <= 10) And (triangle49_2.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_2.Top = ctrl.Top
                                        triangle49_2.Left = ctrl.Left - 30
                                        triangle49_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never sets it back to 0.
                                        gauche = 1

                                    Else

                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Left-hand neighbour of the new spot: a placed piece exactly 30 pixels further left
            ' on the same Top, read from its d edge with codes 1 or 4. It supplies chiffre3d for
            ' the second row, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle49_2.Left - 30 = ctrl2.Left) And (triangle49_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Piece above, as in try 1: its Top is exactly 53 smaller at the same Left, and any
            ' code from 1 to 4 fits. It gives chiffre4b for the third row.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If (triangle49_2.Top - 53 = ctrl3.Top) And (triangle49_2.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Same overlap check as in try 1. It runs before the try 2 form is created, so a
            ' rejected drop never opens a form.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                    triangle49_2.Enabled = True
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    triangle49_2.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next


            ' Try 2 form: row one pairs chiffre2g, from the piece on the right, with chiffre1d;
            ' row two pairs chiffre3d with chiffre1g; row three pairs chiffre4b with chiffre1h.
            ' The ordering per operation follows try 1.
            If trg2 = 1 Then
                calculseul2 = New calculseul()
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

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

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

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

                ' Missing rows are blanked with "/" and their answer fields disabled, as in try 1.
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

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = CStr(nombrechiffre) & " x"
                    calculseul2.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = CStr(nombrechiffre) & " x"
                        calculseul2.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = CStr(nombrechiffre) & " x"
                        calculseul2.m6.Text = CStr(nombrechiffre) & " x"
                    End If

                End If
            End If

        End If

        ' Try 3 runs only when neither earlier try snapped. The piece goes directly below a placed
        ' odd-numbered piece, 53 pixels lower at the same Left, and any colour code from 1 to 4 on
        ' the b edge accepts it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is measured from ctrl.Top + 53. For a placed piece at
                                ' Top 100, Left 200, a drop at Top 160, Left 195 gives 160 - 100 -
                                ' 53 = 7 and -5, so the piece snaps to Top 153, Left 200.
                                If (triangle49_2.Top - ctrl.Top - 53 <= 10) And (triangle49_2.Top - ctrl.Top - 53 >= -10) And (triangle49_2.Left - ctrl.Left <= 10) And (triangle49_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle49_2.Top = ctrl.Top + 53
                                        triangle49_2.Left = ctrl.Left
                                        triangle49_2.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' In this try the second row comes from a placed piece exactly 30 pixels to the left,
            ' read from its d edge with codes 1 or 4. It gives chiffre3d, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle49_2.Left - 30 = ctrl2.Left) And (triangle49_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' The third row comes from a piece exactly 30 pixels to the right, read from its g
            ' edge with codes 3 or 4. It gives chiffre4g, paired with chiffre1d. Here trh3 marks a
            ' right-hand neighbour, not a piece above as in the other tries.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle49_2.Left + 30 = ctrl3.Left) And (triangle49_2.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1


                                        Else
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Overlap check as before, reached only when tries 1 and 2 did not snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                    triangle49_2.Enabled = True
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    triangle49_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Try 3 form: row one pairs chiffre2b, from the piece above, with chiffre1h; row two
            ' pairs chiffre3d with chiffre1g; row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Calculseul3 = New calculseul()
                Calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    Calculseul3.chiffre1.Text = chiffre2b
                    Calculseul3.chiffre2.Text = chiffre1h
                    Calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        Calculseul3.chiffre1.Text = chiffre2b
                        Calculseul3.chiffre2.Text = chiffre1h
                    Else
                        Calculseul3.chiffre1.Text = chiffre1h
                        Calculseul3.chiffre2.Text = chiffre2b
                    End If
                    Calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calculseul3.chiffre1.Text = chiffre2b
                        Calculseul3.chiffre2.Text = chiffre1h
                    Else
                        Calculseul3.chiffre1.Text = chiffre1h
                        Calculseul3.chiffre2.Text = chiffre2b
                    End If
                    Calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        Calculseul3.chiffre1.Text = chiffre2b
                        Calculseul3.chiffre2.Text = chiffre1h
                    Else
                        Calculseul3.chiffre1.Text = chiffre1h
                        Calculseul3.chiffre2.Text = chiffre2b
                    End If
                    Calculseul3.signe1.Text = ":"

                End If

                ' The second row is filled only when the left-hand neighbour was found, with the
                ' same per-operation ordering as the first row.
                If trd3 = 1 Then
                    If operation = 1 Then
                        Calculseul3.chiffre3.Text = chiffre3d
                        Calculseul3.chiffre4.Text = chiffre1g
                        Calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Calculseul3.chiffre3.Text = chiffre3d
                            Calculseul3.chiffre4.Text = chiffre1g
                        Else
                            Calculseul3.chiffre3.Text = chiffre1g
                            Calculseul3.chiffre4.Text = chiffre3d
                        End If
                        Calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calculseul3.chiffre3.Text = chiffre3d
                            Calculseul3.chiffre4.Text = chiffre1g
                        Else
                            Calculseul3.chiffre3.Text = chiffre1g
                            Calculseul3.chiffre4.Text = chiffre3d
                        End If
                        Calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            Calculseul3.chiffre3.Text = chiffre3d
                            Calculseul3.chiffre4.Text = chiffre1g
                        Else
                            Calculseul3.chiffre3.Text = chiffre1g
                            Calculseul3.chiffre4.Text = chiffre3d
                        End If
                        Calculseul3.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when the right-hand neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        Calculseul3.chiffre5.Text = chiffre4g
                        Calculseul3.chiffre6.Text = chiffre1d
                        Calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            Calculseul3.chiffre5.Text = chiffre4g
                            Calculseul3.chiffre6.Text = chiffre1d
                        Else
                            Calculseul3.chiffre5.Text = chiffre1d
                            Calculseul3.chiffre6.Text = chiffre4g
                        End If
                        Calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calculseul3.chiffre5.Text = chiffre4g
                            Calculseul3.chiffre6.Text = chiffre1d
                        Else
                            Calculseul3.chiffre5.Text = chiffre1d
                            Calculseul3.chiffre6.Text = chiffre4g
                        End If

                        Calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            Calculseul3.chiffre5.Text = chiffre4g
                            Calculseul3.chiffre6.Text = chiffre1d
                        Else
                            Calculseul3.chiffre5.Text = chiffre1d
                            Calculseul3.chiffre6.Text = chiffre4g
                        End If
                        Calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours are blanked the same way as in the other tries, and their
                ' answer fields are disabled.
                If trd3 = 0 Then
                    Calculseul3.chiffre3.Text = "/"
                    Calculseul3.chiffre4.Text = "/"
                    Calculseul3.resultat2.Text = "/"
                    Calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Calculseul3.chiffre5.Text = "/"
                    Calculseul3.chiffre6.Text = "/"
                    Calculseul3.resultat3.Text = "/"
                    Calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    Calculseul3.total.Text = "/"
                    Calculseul3.total.Enabled = False

                End If

                ' The "n x" prefixes are added only to rows that exist, as in the other tries.
                If chiffremultiple = 1 Then
                    Calculseul3.m1.Text = CStr(nombrechiffre) & " x"
                    Calculseul3.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        Calculseul3.m3.Text = CStr(nombrechiffre) & " x"
                        Calculseul3.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        Calculseul3.m5.Text = CStr(nombrechiffre) & " x"
                        Calculseul3.m6.Text = CStr(nombrechiffre) & " x"
                    End If

                End If

            End If
        End If

        ' No try snapped, because the piece was dropped too low or outside every ±10 window, so it
        ' returns to triangle49_1's position. The early exits above have already moved it back on
        ' their own.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_2.Top = triangle49_1.Top
            triangle49_2.Left = triangle49_1.Left
        End If

        ' Every rejection leaves the handler before this point. The counter therefore rises only
        ' on a release that snapped and passed all neighbour and overlap checks, which is exactly
        ' when a form was opened. compteur then shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
