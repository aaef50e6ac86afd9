' Handles the mouse being released over the draggable piece triangle27_4. A right click swaps it
' for triangle27_5. Otherwise the piece is tested against pieces already placed in Panel1, which
' are the disabled controls named triangle{n}_{k}, and it is either snapped into place or sent
' back to triangle27_1's position. Three ways of attaching are tried in order: 30 px right of a
' piece, 30 px left of a piece, or 53 px below a piece; only the first that snaps continues, so at
' most one of trg1, trg2 and trg3 becomes 1. Neighbours found next to the snapped spot add rows.
' The numbers gathered through couleur_triangle and chiffrage fill a new calculseul window with up
' to three exercises whose sign comes from operation, and compteurtriangle is increased.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle27_4. After a left-button release, every exit
    ''' before the last If returns the piece to triangle27_1's position. A colour mismatch or an
    ''' occupied spot ends the handler early, before any window opens and before the placement
    ''' counter is touched.
    ''' </summary>
    Private Sub triangle27_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_4.MouseUpEvent


        ' The right button swaps this piece for triangle27_5 and brings that one to the front. The
        ' snap logic below does not run for triangle27_4.
        If e.button = 2 Then
            triangle27_4.Visible = 0
            triangle27_5.Visible = 1
            triangle27_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. The snap tests below still run for any
        ' button other than the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are cleared so that values from an earlier drop cannot influence the
        ' phase guards or the final counter test. trg1, trg2 and trg3 record which attachment
        ' snapped. The trd and trh flags record which extra rows that attachment found.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers carried by this piece. chiffre1g is always paired with a
        ' neighbour's "d" number (chiffre2d, chiffre3d). chiffre1d is paired with a "g" number
        ' (chiffre3g, chiffre2g, chiffre4g). chiffre1h is paired with a "b" number (chiffre4b,
        ' chiffre2b). This pairing holds in all three phases.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 7

        ' Phase 1 tries to attach the piece 30 px to the right of a placed piece whose second
        ' index is odd. a = 1..61 and b = 1, 3, 5 give 183 candidate names. For each name the
        ' whole of Panel1.Controls is walked, and names with no matching control are skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled, which is how a placed piece
                        ' is marked; this piece disables itself when it snaps. The piece's Top
                        ' must also be above socle1.Top minus triangle1_1.Height. A drop at or
                        ' below that line never snaps here, and it falls through to the return at
                        ' the end.
                        If ctrl.Enabled = 0 And triangle27_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8-character "triangle" prefix and
                            ' keeps the rest of the name, so "triangle12_3" becomes "coul12_3d".
                            ' couleur_triangle is called with this name in couleur1, and couleur
                            ' is read right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' This is a ±10 px tolerance on both axes around the target spot
                            ' (ctrl.Left + 30, ctrl.Top). Example: ctrl is at Left 100, Top 200
                            ' and the piece is released at Left 135, Top 195. Then 135 − 130 = 5
                            ' and 195 − 200 = −5, both within range, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle27_4.Top - ctrl.Top <= 10 And triangle27_4.Top - ctrl.Top >= -10 And (triangle27_4.Left - (ctrl.Left + 30)) <= 10 And (triangle27_4.Left - (ctrl.Left + 30)) >= -10 Then

                                ' Only codes 3 and 4 are accepted for a "d" entry. Code 4 is also
                                ' accepted by the "g" test (2 or 4) and the "b" test (1 or 4), so
                                ' it fits every edge checked in this handler.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffre gets the same name as couleur1. chiffred is read
                                    ' right after chiffrage and kept in chiffre2d, which becomes
                                    ' the first number of row 1 in the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece snaps to the exact target so that the neighbour
                                    ' steps below can compare positions with plain equality.
                                    ' Disabling it marks it as placed, which is why the overlap
                                    ' scan further down must exclude triangle27_4 by name.
                                    triangle27_4.Top = ctrl.Top
                                    triangle27_4.Left = ctrl.Left + 30
                                    triangle27_4.Enabled = 0

                                    ' The loops keep running after a match, so another placed
                                    ' piece within tolerance is still examined.
                                    trg1 = 1

                                Else
                                    ' With a wrong colour, the piece goes back to triangle27_1's
                                    ' position and the handler ends. No window opens and the
                                    ' counter does not change.
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' Phase 1, second step: look for a placed odd-indexed piece exactly 30 px to the right on
        ' the same row. Exact equality only works because both positions come from snapping, and
        ' this step has no socle1 height guard.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then

                                ' couleur1 now uses the "g" suffix, so the neighbour's "g" entry
                                ' is tested.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle27_4.Left + 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                    ' Codes 2 or 4 are accepted. The chiffreg value from chiffrage
                                    ' is stored in chiffre3g, and trd1 adds a second row to the
                                    ' window.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' This rejection comes after the piece was snapped and
                                        ' disabled. Besides moving it back, it must be re-enabled,
                                        ' or it would stay disabled at triangle27_1's position.
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        triangle27_4.Enabled = 1
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third step: a placed odd-indexed piece exactly 53 px above the snapped piece at the same
        ' Left. Its "b" entry must be 1 or 4, its chiffreb is stored in chiffre4b, and trh1 adds
        ' the third row.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle27_4.Top - 53 = ctrl3.Top And triangle27_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        triangle27_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on even-indexed pieces (second index 2, 4, 6). If a disabled one sits at
        ' exactly the same Top and Left, the spot is taken. The piece is re-enabled and returned,
        ' and the handler ends without a window or a count. The name test is needed because
        ' triangle27_4 falls in this range and is itself disabled after snapping. The check runs
        ' even when phase 1 did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then

                            If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_4" Then

                                triangle27_4.Enabled = 1
                                triangle27_4.Top = triangle27_1.Top
                                triangle27_4.Left = triangle27_1.Left
                                triangle27_4.Enabled = 1

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A new calculseul instance is created for each phase-1 snap. Its labels are set after
        ' Show is called.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()

            ' Row 1 pairs chiffre2d with chiffre1g. operation 1 adds them in a fixed order, 2
            ' subtracts with the larger first, 3 multiplies in a random order, and 4 divides with
            ' the larger first. Any other value leaves the row's labels as they were.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Putting the larger number first keeps the difference non-negative. Example:
                ' chiffre2d = 3 and chiffre1g = 4 make 3 > 4 false, so the row reads 4 − 3. Equal
                ' values take the Else branch, where the order does not matter.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2 with equal chance. Example: Rnd = 0.7 gives 2.4, so mul = 2 and chiffre1g
                ' is shown first. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division uses the same ordering as subtraction, so the larger number is shown as
                ' the dividend.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"
            End If


            ' Row 2 exists only when the right-hand neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 6 and chiffre1d = 5 give 6 > 5, so the row reads 6 − 5.
                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else

                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else

                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = ":"

                End If
            End If

            ' Row 3 exists only when a piece was found above. It pairs chiffre4b with chiffre1h
            ' under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then

                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h

                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h

                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b

                    End If

                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then

                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h

                    Else

                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = ":"
                End If

            End If

            ' A row without a neighbour shows "/" in both number labels and in its answer field,
            ' and the answer field is disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = 0
            End If

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = 0
            End If

            ' When only row 1 is filled, the total is blanked and disabled too, so a total is
            ' offered only when at least two rows exist.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = 0
            End If

            ' When chiffremultiple is 1, the m labels of every filled row get nombrechiffre
            ' followed by " x". For example, nombrechiffre = 10 gives "10 x". The m labels of rows
            ' shown as "/" are not set.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Phase 2 is tried only when phase 1 did not snap. It attaches the piece 30 px to the left
        ' of a placed odd-indexed piece, tests that piece's "g" entry (2 or 4), and stores its
        ' number in chiffre2g.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle27_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The ±10 px tolerance now applies around (ctrl.Left − 30,
                                ' ctrl.Top). Example: ctrl at Left 100 and a release at Left 78
                                ' give 78 − 70 = 8, which is within range, so the piece snaps to
                                ' Left 70.
                                If triangle27_4.Top - ctrl.Top <= 10 And triangle27_4.Top - ctrl.Top >= -10 And (triangle27_4.Left - (ctrl.Left - 30)) <= 10 And (triangle27_4.Left - (ctrl.Left - 30)) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle27_4.Top = ctrl.Top
                                        triangle27_4.Left = ctrl.Left - 30
                                        triangle27_4.Enabled = 0

                                        trg2 = 1

                                        gauche = 1

                                    Else
                                        ' On a colour mismatch the piece returns and the handler
                                        ' exits. Phase 3 is never tried after a phase-2 mismatch.
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next

            ' Second step of phase 2: a placed piece exactly 30 px to the left on the same row.
            ' Its "d" entry must be 3 or 4, its number goes to chiffre3d, and trd2 adds row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle27_4.Left - 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = 1
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third step: a placed piece exactly 53 px above at the same Left. The test and
            ' storage match phase 1 (chiffre4b), and trh2 adds row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2



                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle27_4.Top - 53 = ctrl3.Top And triangle27_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = 1
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check is repeated here, so that a phase-2 snap onto an occupied
            ' spot is undone before a window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_4" Then

                                    triangle27_4.Enabled = 1
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    triangle27_4.Enabled = 1

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the phase-2 window, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Sign and ordering follow
            ' the same operation rules as calcul1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 2 and chiffre1d = 5 give 2 > 5 false, so the row reads
                    ' 5 − 2.
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = ":"
                End If

                ' Row 2 of this window is filled only when the left-hand neighbour set trd2.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = ":"

                    End If
                End If

                ' Row 3 is filled only when trh2 was set by a piece 53 px above.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then

                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else

                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then


                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else

                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else

                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = ":"
                    End If

                End If

                ' Missing rows are blanked with "/" and their answer fields disabled, exactly as
                ' for calcul1.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = 0
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = 0
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = 0
                End If

                ' The multiplier labels are set only for rows that were actually filled.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Phase 3 is tried only when neither side attachment snapped. It attaches the piece 53 px
        ' below a placed odd-indexed piece, tests that piece's "b" entry (1 or 4), and stores its
        ' number in chiffre2b.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle27_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' The tolerance applies around (ctrl.Left, ctrl.Top + 53).
                                ' Example: ctrl.Top = 200 and a release at Top 258 with the same
                                ' Left give 258 − 200 − 53 = 5, which is within range, so the
                                ' piece snaps to Top 253.
                                If triangle27_4.Top - ctrl.Top - 53 <= 10 And triangle27_4.Top - ctrl.Top - 53 >= -10 And (triangle27_4.Left - ctrl.Left <= 10 And triangle27_4.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle27_4.Top = ctrl.Top + 53
                                        triangle27_4.Left = ctrl.Left
                                        triangle27_4.Enabled = 0

                                        trg3 = 1

                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next

            ' Second step: a placed piece exactly 30 px to the left on the snapped row. Its "d"
            ' entry must be 3 or 4, its number goes to chiffre3d, and trd3 adds row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle27_4.Left - 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = 1
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third step: a placed piece exactly 30 px to the right. Its "g" entry must be 2 or 4,
            ' and its number goes to chiffre4g. In this phase, row 3 therefore comes from a side
            ' neighbour, not from one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle27_4.Left + 30 = ctrl3.Left And triangle27_4.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is run once more for a phase-3 snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle27_4" Then


                                    triangle27_4.Enabled = 1
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    triangle27_4.Enabled = 1

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the phase-3 window, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = ":"
                End If

                ' Row 2 is filled only when trd3 was set.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else

                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when trh3 was set.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' Example: chiffre4g = 8 and chiffre1d = 5 give 8 > 5, so the row reads 8
                        ' − 5.
                        If chiffre4g > chiffre1d Then

                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else

                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else

                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then

                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else

                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = ":"
                    End If
                End If


                ' The same blanking of missing rows and the total is applied as in the other two
                ' windows.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = 0
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = 0
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No phase snapped, because nothing was within tolerance or the piece was at or below the
        ' socle1 line. The piece returns to triangle27_1's position. It was not disabled on this
        ' path, so Enabled is left alone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_4.Top = triangle27_1.Top
            triangle27_4.Left = triangle27_1.Left
        End If

        ' This point is reached with a flag set only when no mismatch or overlap exited early.
        ' compteurtriangle therefore counts completed placements, and its value is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
