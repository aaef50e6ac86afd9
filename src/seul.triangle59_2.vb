' Handles the release of the draggable piece triangle59_2 on Panel1: it decides whether the piece
' snaps into place beside an already placed piece and, if it does, opens a Calculseul window with
' up to three arithmetic rows. Three primary placements are tried in order: 30 pixels to the right
' of a placed piece, 30 pixels to its left, then 53 pixels below it. Each accepted fit then looks
' for further exact neighbours and runs an overlap check. State passes through form-level fields
' (the trg/trd/trh flags, the chiffre values, couleur1, couleur and chiffre), so each field must
' be set before the helper that follows it runs. A rejected or unmatched drop sends the piece back
' to triangle59_1's position, and a successful one increments compteurtriangle.
Imports System.Media
Imports AxTransPicture


Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. For any button other than 2, the drop either
    ''' snaps and disables the piece and opens one Calculseul window, or moves the piece back to
    ''' triangle59_1's Top and Left.
    ''' </summary>
    Private Sub triangle59_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_2.MouseUpEvent

        ' Created only when a primary placement succeeds. The three branches below exclude each
        ' other, because each later branch needs the earlier flags to be 0, so at most one
        ' Calculseul window opens per release.
        Dim t As Calculseul

        ' Right button hides this piece and shows triangle59_3 instead. The rest of the handler does
        ' not run and does not test triangle59_2's position.
        If e.button = 2 Then
            triangle59_2.Visible = False
            triangle59_3.Visible = True
            ' BringToFront puts the swapped-in piece above the other controls on the panel, so it
            ' is not hidden behind a placed piece.
            triangle59_3.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A middle release still reaches the placement
        ' logic below, with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are form-level, so all nine are reset on every release to keep an earlier
        ' drop from leaking in. The digit picks the branch: trg marks that branch's primary fit,
        ' while trd and trh mark the two extra neighbours that become rows two and three.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own values are fixed at 9, 3 and 1, and each one is the partner for a
        ' neighbour value on one side. chiffre1g pairs with a neighbour's d value, chiffre1d with
        ' a g value, and chiffre1h with a b value.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 1

        ' First branch: is the piece within 10 pixels of the slot 30 pixels to the right of a
        ' placed piece? Only names with odd suffixes 1, 3 and 5 and numbers 1 to 61 are scanned as
        ' candidates.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' Each built name is matched by a full pass over Panel1.Controls. Names that do
                ' not exist on the panel are simply never matched.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already fixed on the board. The
                        ' drop is considered only while triangle59_2's Top is above socle1's Top
                        ' minus triangle1_1's Height, so lower drops never snap in this branch.
                        If Not ctrl.Enabled And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-character "triangle" prefix and
                            ' returns the rest, even though 12 is longer than what remains. For
                            ' example, "triangle12_3" gives "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 must be set before this call, because the acceptance test
                            ' below reads couleur straight after it.
                            couleur_triangle()

                            ' The tolerance window is ±10 pixels on both axes. Example: with a
                            ' placed piece at Left 100, Top 200, a drop at Left 137, Top 195 gives
                            ' 137 - 130 = 7 and 195 - 200 = -5, both inside, so the piece snaps to
                            ' Left 130, Top 200.
                            If triangle59_2.Top - ctrl.Top <= 10 And triangle59_2.Top - ctrl.Top >= -10 And triangle59_2.Left - (ctrl.Left + 30) <= 10 And triangle59_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 accept a neighbour on this side. Any
                                ' other code inside the window rejects the whole drop at once,
                                ' before the other candidates are tried.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage runs with chiffre set, and chiffred is read right
                                    ' after it, so these three lines must keep their order.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters, because the follow-up
                                    ' neighbour tests and the overlap test compare positions with
                                    ' = rather than with a window.
                                    triangle59_2.Top = ctrl.Top
                                    triangle59_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same state
                                    ' the scans use to recognise fixed pieces.
                                    triangle59_2.Enabled = False

                                    ' The scan continues after a fit. A second placed piece inside
                                    ' the window would overwrite chiffre2d and the position, so
                                    ' the last match in scan order wins.
                                    trg1 = 1

                                Else
                                    ' Exit Sub here skips the overlap check, the Calculseul window
                                    ' and the counter.
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Second neighbour: a placed odd-suffixed piece exactly 30 pixels to the right, at the
        ' same Top. Its g colour must be 3 or 4, and its value feeds the second row.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality can match only because the primary fit snapped
                                ' triangle59_2 to the neighbour's coordinates. A piece one pixel
                                ' off is ignored, not rejected.
                                If triangle59_2.Left + 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A clashing right neighbour undoes the whole drop: the
                                        ' position is restored and Enabled is set back to True. No
                                        ' window or counter update happens, even though trg1 is
                                        ' already 1.
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        triangle59_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If


        ' Third neighbour: a placed piece exactly 53 pixels higher (Top smaller by 53), at the
        ' same Left. Any colour code from 1 to 4 is accepted, and its b value becomes chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                ' Example: triangle59_2 snapped at Top 200, Left 130 matches a
                                ' placed piece at Top 147, Left 130.
                                If triangle59_2.Top - 53 = ctrl3.Top And triangle59_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        triangle59_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Overlap check on even suffixes 2, 4 and 6: a disabled piece at exactly the same Top and
        ' Left means the slot is taken, so the drop is undone. The name test stops triangle59_2,
        ' which is even-suffixed and disabled after snapping, from matching itself.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                triangle59_2.Enabled = True
                                triangle59_2.Top = triangle59_1.Top
                                triangle59_2.Left = triangle59_1.Left
                                triangle59_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' The window is built only after every rejection path above has had its chance to exit.
        If trg1 = 1 Then
            t = New Calculseul
            t.Show()
            ' Timer2 is started and valide is set to "1" each time a window opens in this handler.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign. With 1 (addition) the neighbour value goes first, with 2
            ' and 4 (subtraction and division) the value that compares greater goes first, and
            ' with 3 (multiplication) the order is random. Any other value leaves the row labels
            ' unset.
            If operation = 1 Then
                t.chiffre1.Text = chiffre2d
                t.chiffre2.Text = chiffre1g
                t.signe1.Text = "+"
            ElseIf operation = 2 Then


                ' Example: chiffre2d 4 against chiffre1g 9 fails the test, so the row is shown as
                ' 9 - 4.
                If chiffre2d > chiffre1g Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and Int(2 * Rnd() + 1) maps Rnd's range [0, 1)
                ' to 1 or 2 with equal odds, choosing which operand is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = "x"
            ElseIf operation = 4 Then


                If chiffre2d > chiffre1g Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = ":"
            End If

            ' Rows two and three are filled only for neighbours that were found, using the same
            ' per-operation ordering rules as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    t.chiffre3.Text = chiffre3g
                    t.chiffre4.Text = chiffre1d
                    t.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the upper neighbour's b value with this piece's chiffre1h, which
            ' is 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    t.chiffre5.Text = chiffre4b
                    t.chiffre6.Text = chiffre1h
                    t.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        t.chiffre5.Text = chiffre4b
                        t.chiffre6.Text = chiffre1h
                    Else
                        t.chiffre5.Text = chiffre1h
                        t.chiffre6.Text = chiffre4b
                    End If
                    t.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        t.chiffre5.Text = chiffre4b
                        t.chiffre6.Text = chiffre1h
                    Else
                        t.chiffre5.Text = chiffre1h
                        t.chiffre6.Text = chiffre4b
                    End If
                    t.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        t.chiffre5.Text = chiffre4b
                        t.chiffre6.Text = chiffre1h
                    Else
                        t.chiffre5.Text = chiffre1h
                        t.chiffre6.Text = chiffre4b
                    End If
                    t.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in every box, and its answer box is disabled.
            If trd1 = 0 Then
                t.chiffre3.Text = "/"
                t.chiffre4.Text = "/"
                t.resultat2.Text = "/"
                t.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                t.chiffre5.Text = "/"
                t.chiffre6.Text = "/"
                t.resultat3.Text = "/"
                t.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, which leaves a single-row
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                t.total.Text = "/"
                t.total.Enabled = False
            End If


            'multiple

            If chiffremultiple = 1 Then
                ' With chiffremultiple = 1, both operand labels of each present row get
                ' nombrechiffre followed by " x". Rows that are absent are left untouched.
                t.m1.Text = nombrechiffre & " x"
                t.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    t.m3.Text = nombrechiffre & " x"
                    t.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    t.m5.Text = nombrechiffre & " x"
                    t.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second branch, tried only when the first found no fit: the piece may sit 30 pixels to
        ' the left of a placed piece. It is matched on that neighbour's g colour, and the value
        ' pairs with chiffre1d, which is 3.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()


                                ' Example: with a placed piece at Left 100, a drop at Left 62
                                ' gives 62 - 70 = -8, which is inside the window, so the piece
                                ' snaps to Left 70.
                                If triangle59_2.Top - ctrl.Top <= 10 And triangle59_2.Top - ctrl.Top >= -10 And triangle59_2.Left - (ctrl.Left - 30) <= 10 And triangle59_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 3 and 4 accept on the g side. Any other code inside
                                    ' the window sends the piece back without touching Enabled.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_2.Top = ctrl.Top
                                        triangle59_2.Left = ctrl.Left - 30
                                        triangle59_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only here and is never cleared in this
                                        ' handler, so it stays 1 after later drops.
                                        gauche = 1
                                    Else
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Extra neighbour exactly 30 pixels further left: its d colour must be 2 or 4, and its
            ' value, chiffre3d, pairs with chiffre1g (9) in row two.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' The test is on exact coordinates, relying on the snap to
                                    ' ctrl.Left - 30 done above.
                                    If triangle59_2.Left - 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Extra neighbour 53 pixels higher at the same Left, as in the first branch. It stores
            ' into chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle59_2.Top - 53 = ctrl3.Top And triangle59_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' The same overlap check as in the first branch, now against the position snapped in
            ' this branch.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                    triangle59_2.Enabled = True
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    triangle59_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Window setup as in the first branch, but row one pairs the neighbour's g value,
            ' chiffre2g, with chiffre1d (3).
            If trg2 = 1 Then
                t = New Calculseul
                t.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    t.chiffre1.Text = chiffre2g
                    t.chiffre2.Text = chiffre1d
                    t.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 7 against chiffre1d 3 passes the test, so the row reads 7
                    ' - 3, or 7 : 3 for division.
                    If chiffre2g > chiffre1d Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = ":"
                End If

                ' Row two pairs the far-left neighbour's chiffre3d with chiffre1g (9).
                If trd2 = 1 Then

                    If operation = 1 Then
                        t.chiffre3.Text = chiffre3d
                        t.chiffre4.Text = chiffre1g
                        t.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = ":"
                    End If
                End If

                ' Row three pairs the upper neighbour's chiffre4b with chiffre1h (1).
                If trh2 = 1 Then

                    If operation = 1 Then
                        t.chiffre5.Text = chiffre4b
                        t.chiffre6.Text = chiffre1h
                        t.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            t.chiffre5.Text = chiffre4b
                            t.chiffre6.Text = chiffre1h
                        Else
                            t.chiffre5.Text = chiffre1h
                            t.chiffre6.Text = chiffre4b
                        End If
                        t.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            t.chiffre5.Text = chiffre4b
                            t.chiffre6.Text = chiffre1h
                        Else
                            t.chiffre5.Text = chiffre1h
                            t.chiffre6.Text = chiffre4b
                        End If
                        t.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            t.chiffre5.Text = chiffre4b
                            t.chiffre6.Text = chiffre1h
                        Else
                            t.chiffre5.Text = chiffre1h
                            t.chiffre6.Text = chiffre4b
                        End If
                        t.signe3.Text = ":"
                    End If
                End If

                ' The placeholder rules match the first branch, now keyed on trd2 and trh2.
                If trd2 = 0 Then
                    t.chiffre3.Text = "/"
                    t.chiffre4.Text = "/"
                    t.resultat2.Text = "/"
                    t.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    t.chiffre5.Text = "/"
                    t.chiffre6.Text = "/"
                    t.resultat3.Text = "/"
                    t.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    t.total.Text = "/"
                    t.total.Enabled = False
                End If

                ' The multiple labels are keyed on this branch's flags, so rows from other
                ' branches never receive them.
                If chiffremultiple = 1 Then
                    t.m1.Text = nombrechiffre & " x"
                    t.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        t.m3.Text = nombrechiffre & " x"
                        t.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        t.m5.Text = nombrechiffre & " x"
                        t.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third branch, tried only when neither side fit: the piece may sit 53 pixels below a
        ' placed piece, within ±10 pixels. Any colour code from 1 to 4 on that neighbour's b side
        ' is accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' Example: with a placed piece at Top 100, Left 130, a drop at Top
                                ' 160, Left 127 gives 160 - 100 - 53 = 7 and -3, both inside, so
                                ' the piece snaps to Top 153, Left 130.
                                If triangle59_2.Top - ctrl.Top - 53 <= 10 And triangle59_2.Top - ctrl.Top - 53 >= -10 And (triangle59_2.Left - ctrl.Left <= 10 And triangle59_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b pairs with chiffre1h (1) in row one.
                                        chiffre2b = chiffreb
                                        triangle59_2.Top = ctrl.Top + 53
                                        triangle59_2.Left = ctrl.Left
                                        triangle59_2.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Extra neighbour exactly 30 pixels to the left: its d colour must be 2 or 4, and its
            ' value, chiffre3d, feeds row two.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle59_2.Left - 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Extra neighbour exactly 30 pixels to the right: its g colour must be 3 or 4. Its
            ' value lands in chiffre4g and sets trh3, which drives row three.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle59_2.Left + 30 = ctrl3.Left And triangle59_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            ' Here trh3 stands for the right-hand neighbour, not
                                            ' an upper one, so row three pairs chiffre4g with
                                            ' chiffre1d.
                                            trh3 = 1
                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' The overlap check runs again against the position snapped in this branch. A hit
            ' undoes the drop before any window opens.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                    triangle59_2.Enabled = True
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    triangle59_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Row one pairs chiffre2b with chiffre1h (1), row two pairs chiffre3d with chiffre1g
            ' (9), and row three pairs chiffre4g with chiffre1d (3).
            If trg3 = 1 Then
                t = New Calculseul
                t.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    t.chiffre1.Text = chiffre2b
                    t.chiffre2.Text = chiffre1h
                    t.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2b 5 against chiffre1h 1 passes the test, so the row reads 5
                    ' - 1.
                    If chiffre2b > chiffre1h Then
                        t.chiffre1.Text = chiffre2b
                        t.chiffre2.Text = chiffre1h
                    Else
                        t.chiffre1.Text = chiffre1h
                        t.chiffre2.Text = chiffre2b
                    End If
                    t.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        t.chiffre1.Text = chiffre2b
                        t.chiffre2.Text = chiffre1h
                    Else
                        t.chiffre1.Text = chiffre1h
                        t.chiffre2.Text = chiffre2b
                    End If
                    t.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        t.chiffre1.Text = chiffre2b
                        t.chiffre2.Text = chiffre1h
                    Else
                        t.chiffre1.Text = chiffre1h
                        t.chiffre2.Text = chiffre2b
                    End If
                    t.signe1.Text = ":"
                End If

                ' Row two is filled only when the left neighbour was found in this branch.
                If trd3 = 1 Then

                    If operation = 1 Then
                        t.chiffre3.Text = chiffre3d
                        t.chiffre4.Text = chiffre1g
                        t.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = ":"
                    End If
                End If

                ' Row three uses the right neighbour's g value, with the same ordering rules per
                ' operation as the other rows.
                If trh3 = 1 Then
                    If operation = 1 Then
                        t.chiffre5.Text = chiffre4g
                        t.chiffre6.Text = chiffre1d
                        t.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            t.chiffre5.Text = chiffre4g
                            t.chiffre6.Text = chiffre1d
                        Else
                            t.chiffre5.Text = chiffre1d
                            t.chiffre6.Text = chiffre4g
                        End If
                        t.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            t.chiffre5.Text = chiffre4g
                            t.chiffre6.Text = chiffre1d
                        Else
                            t.chiffre5.Text = chiffre1d
                            t.chiffre6.Text = chiffre4g
                        End If
                        t.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            t.chiffre5.Text = chiffre4g
                            t.chiffre6.Text = chiffre1d
                        Else
                            t.chiffre5.Text = chiffre1d
                            t.chiffre6.Text = chiffre4g
                        End If
                        t.signe3.Text = ":"
                    End If
                End If


                ' A row with no neighbour shows "/" in every box, and its answer box is disabled,
                ' as in the other branches.
                If trd3 = 0 Then
                    t.chiffre3.Text = "/"
                    t.chiffre4.Text = "/"
                    t.resultat2.Text = "/"
                    t.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    t.chiffre5.Text = "/"
                    t.chiffre6.Text = "/"
                    t.resultat3.Text = "/"
                    t.resultat3.Enabled = False
                End If

                ' total stays enabled whenever at least one extra row exists.
                If trd3 = 0 And trh3 = 0 Then
                    t.total.Text = "/"
                    t.total.Enabled = False
                End If

                ' The multiple prefixes follow this branch's flags trd3 and trh3.
                If chiffremultiple = 1 Then
                    t.m1.Text = nombrechiffre & " x"
                    t.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        t.m3.Text = nombrechiffre & " x"
                        t.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        t.m5.Text = nombrechiffre & " x"
                        t.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' If no branch found a primary fit, the piece returns to triangle59_1's position. In this
        ' case it was not disabled during this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_2.Top = triangle59_1.Top
            triangle59_2.Left = triangle59_1.Left
        End If

        ' The counter rises only when a branch fit and no later check exited early. compteur then
        ' shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
