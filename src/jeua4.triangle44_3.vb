' Handles the mouse being released over the triangle44_3 piece on Panel1. It tries to snap the
' piece next to a piece that is already locked, checks the values on neighbouring edges through
' the parameterless helpers couleur_triangle and chiffrage, and opens a calculseul window showing
' the number pairs to work out. There are three placement attempts: 30 px right of a locked piece,
' 30 px left of one, then 53 px above one. Each attempt runs only if the one before it did not
' snap, and each is followed by checks of further neighbours and an overlap scan. A colour
' mismatch or an overlap sends the piece back to triangle44_2's position and returns early. A
' successful snap disables the piece to lock it and raises compteurtriangle by one.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle44_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_3.MouseUpEvent

        ' The right button swaps this piece for triangle44_4 and brings that one to the front. The
        ' snap scan below does not run on triangle44_3 afterwards.
        If e.button = 2 Then
            triangle44_3.Visible = False
            triangle44_4.Visible = True
            triangle44_4.BringToFront()
            Exit Sub


        End If
        ' Only the left button clears the drag flag. Any button other than the right one, which
        ' has already returned, still goes on to the snap logic below.
        If e.button = 1 Then


            _mouseDown = False

        End If

        ' Clear every outcome flag before scanning. trg1, trg2 and trg3 record which placement
        ' attempt snapped, and the trd and trh flags record whether that attempt's extra neighbour
        ' checks matched. Every later branch and the final counter update read these flags, so
        ' values left from an earlier drop must not carry over.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values this piece contributes, tagged g, d and b. Each is paired in
        ' the calculseul window against a value read from a neighbouring piece.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1b = 3

        ' First attempt: find a locked piece so this one can sit 30 px to its right. The loops
        ' build 3 × 61 = 183 names with even suffixes (triangle1_2 through triangle61_6) and
        ' compare each name against every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    ' A candidate counts only if it is disabled, which is how this handler marks a
                    ' placed piece. Its top must also lie above socle1.Top minus one piece height,
                    ' so pieces within one triangle height of socle1 are never used as anchors
                    ' here.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                        ' Mid(triangle, 9, 12) skips the 8-character "triangle" prefix and keeps
                        ' the suffix, so triangle12_4 gives "coul12_4d". couleur_triangle takes no
                        ' arguments: couleur1 is its input and couleur, tested just below, is its
                        ' result.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()

                        ' The snap window is ±10 px around the slot 30 px right of the candidate
                        ' at the same top. Example: a candidate at Left 200, Top 100 and a drop at
                        ' Left 236, Top 95 give 236 − 230 = 6 and 95 − 100 = −5. Both are in
                        ' range, so the piece lands at Left 230, Top 100.
                        If triangle44_3.Top - ctrl.Top <= 10 And triangle44_3.Top - ctrl.Top >= -10 And triangle44_3.Left - (ctrl.Left + 30) <= 10 And triangle44_3.Left - (ctrl.Left + 30) >= -10 Then

                            ' The candidate's d value must be 1 or 4. Any other value rejects the
                            ' whole drop: the piece returns to triangle44_2's spot and the handler
                            ' exits with no window and no counter change.
                            If couleur = 1 Or couleur = 4 Then

                                ' chiffrage works the same way, with chiffre as its input and
                                ' chiffred as its result. That result is kept in chiffre2d and
                                ' paired with chiffre1g in the window's first row.
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                chiffrage()
                                chiffre2d = chiffred

                                ' Align exactly on the slot, then disable the piece to lock it.
                                ' The scan keeps running afterwards, so any later candidate is
                                ' tested against this exact position.
                                triangle44_3.Top = ctrl.Top
                                triangle44_3.Left = ctrl.Left + 30
                                triangle44_3.Enabled = False
                                trg1 = 1

                            Else


                                triangle44_3.Top = triangle44_2.Top
                                triangle44_3.Left = triangle44_2.Left
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next


        Next

        ' Runs only after a snap: look for a locked piece exactly 30 px further right. Its g value
        ' may be anything from 1 to 4. Any other value undoes the snap, re-enables the piece and
        ' sends it back to triangle44_2's position.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        ' This match is exact, not within ±10, and has no socle1 filter, because
                        ' the piece is already aligned by the snap. The loop covers only even
                        ' suffixes, so triangle44_3, which has an odd suffix, never matches itself
                        ' here.
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then


                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()

                            If triangle44_3.Left + 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then

                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre3g is shown against chiffre1d in the window's second
                                    ' row, and trd1 turns that row on.
                                    chiffre3g = chiffreg
                                    trd1 = 1


                                Else

                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    triangle44_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next
            Next

        End If

        ' Third check: a locked piece exactly 53 px below at the same Left. Its h value must be 2
        ' or 4. On a match, chiffre4h and trh1 feed the window's third row; otherwise the snap is
        ' undone as above.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then


                            ' Same suffix method with an "h" tag, so triangle7_2 gives "coul7_2h".
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                            couleur_triangle()
                            If triangle44_3.Top + 53 = ctrl3.Top And triangle44_3.Left = ctrl3.Left Then

                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                    chiffrage()
                                    chiffre4h = chiffreh
                                    trh1 = 1


                                Else

                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left

                                    triangle44_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next
            Next

        End If

        ' Overlap scan over the odd-suffix names, triangle1_1 through triangle61_5. If a locked
        ' piece already sits at exactly the same Top and Left, the drop is undone and the handler
        ' returns before any window opens or the counter changes. The scan runs whether or not the
        ' piece snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2


                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then


                        ' triangle44_3 has an odd suffix and, once snapped, is itself disabled at
                        ' this exact spot. Without the name test it would always collide with
                        ' itself.
                        If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And ctrl4.Name <> "triangle44_3" Then


                            triangle44_3.Enabled = True

                            triangle44_3.Top = triangle44_2.Top
                            triangle44_3.Left = triangle44_2.Left


                            triangle44_3.Enabled = True
                            Exit Sub


                        End If

                    End If

                Next


            Next
        Next

        ' Each successful first-attempt snap opens a new calculseul window. Its fields are written
        ' after Show, so the window appears first and is filled in right after.
        If trg1 = 1 Then

            Dim calcultriangle1new As New calculseul

            calcultriangle1new.Show()

            ' operation picks the exercise. With 1, the values are added in a fixed order. With 2
            ' and 4, the larger value goes first. With 3, the order is random. Any other value
            ' leaves chiffre1, chiffre2 and signe1 as the window created them. Example: chiffre2d
            ' = 4 and chiffre1g = 6 under operation 2 give chiffre1 = 6, chiffre2 = 4 and "-".
            If operation = 1 Then

                calcultriangle1new.chiffre1.Text = chiffre2d

                calcultriangle1new.chiffre2.Text = chiffre1g
                calcultriangle1new.signe1.Text = "+"

            ElseIf operation = 2 Then


                If chiffre2d > chiffre1g Then

                    calcultriangle1new.chiffre1.Text = chiffre2d

                    calcultriangle1new.chiffre2.Text = chiffre1g

                Else
                    calcultriangle1new.chiffre1.Text = chiffre1g

                    calcultriangle1new.chiffre2.Text = chiffre2d
                End If

                calcultriangle1new.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 × Rnd + 1 lies
                ' in [1, 3) and Int gives 1 or 2 with about equal chance. That result decides
                ' which operand is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcultriangle1new.chiffre1.Text = chiffre2d

                    calcultriangle1new.chiffre2.Text = chiffre1g

                Else
                    calcultriangle1new.chiffre1.Text = chiffre1g

                    calcultriangle1new.chiffre2.Text = chiffre2d
                End If

                calcultriangle1new.signe1.Text = "x"
            ElseIf operation = 4 Then


                If chiffre2d > chiffre1g Then

                    calcultriangle1new.chiffre1.Text = chiffre2d

                    calcultriangle1new.chiffre2.Text = chiffre1g

                Else
                    calcultriangle1new.chiffre1.Text = chiffre1g

                    calcultriangle1new.chiffre2.Text = chiffre2d
                End If
                calcultriangle1new.signe1.Text = ":"
            End If

            ' The second row is filled only if the right-hand neighbour matched: chiffre3g against
            ' chiffre1d, under the same operation rules as the first row.
            If trd1 = 1 Then


                If operation = 1 Then

                    calcultriangle1new.chiffre3.Text = chiffre3g

                    calcultriangle1new.chiffre4.Text = chiffre1d
                    calcultriangle1new.signe2.Text = "+"
                ElseIf operation = 2 Then

                    ' As in the first row, subtraction puts the larger of the two values in
                    ' chiffre3.
                    If chiffre3g > chiffre1d Then


                        calcultriangle1new.chiffre3.Text = chiffre3g

                        calcultriangle1new.chiffre4.Text = chiffre1d
                    Else

                        calcultriangle1new.chiffre3.Text = chiffre1d

                        calcultriangle1new.chiffre4.Text = chiffre3g
                    End If

                    calcultriangle1new.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcultriangle1new.chiffre3.Text = chiffre3g

                        calcultriangle1new.chiffre4.Text = chiffre1d
                    Else


                        calcultriangle1new.chiffre3.Text = chiffre1d

                        calcultriangle1new.chiffre4.Text = chiffre3g
                    End If

                    calcultriangle1new.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then


                        calcultriangle1new.chiffre3.Text = chiffre3g

                        calcultriangle1new.chiffre4.Text = chiffre1d
                    Else


                        calcultriangle1new.chiffre3.Text = chiffre1d

                        calcultriangle1new.chiffre4.Text = chiffre3g
                    End If
                    calcultriangle1new.signe2.Text = ":"
                End If

            End If

            ' The third row is filled only if the piece below matched: chiffre4h against
            ' chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcultriangle1new.chiffre5.Text = chiffre4h

                    calcultriangle1new.chiffre6.Text = chiffre1b

                    calcultriangle1new.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then


                        calcultriangle1new.chiffre5.Text = chiffre4h

                        calcultriangle1new.chiffre6.Text = chiffre1b
                    Else
                        calcultriangle1new.chiffre5.Text = chiffre1b

                        calcultriangle1new.chiffre6.Text = chiffre4h
                    End If
                    calcultriangle1new.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcultriangle1new.chiffre5.Text = chiffre4h

                        calcultriangle1new.chiffre6.Text = chiffre1b

                    Else
                        calcultriangle1new.chiffre5.Text = chiffre1b

                        calcultriangle1new.chiffre6.Text = chiffre4h
                    End If


                    calcultriangle1new.signe3.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre4h > chiffre1b Then


                        calcultriangle1new.chiffre5.Text = chiffre4h

                        calcultriangle1new.chiffre6.Text = chiffre1b
                    Else

                        calcultriangle1new.chiffre5.Text = chiffre1b

                        calcultriangle1new.chiffre6.Text = chiffre4h
                    End If


                    calcultriangle1new.signe3.Text = ":"
                End If

            End If

            ' Rows with no matching neighbour show "/" and their answer boxes are disabled, so
            ' only rows with real pairs can be answered.
            If trd1 = 0 Then

                calcultriangle1new.chiffre3.Text = "/"

                calcultriangle1new.chiffre4.Text = "/"
                calcultriangle1new.resultat2.Text = "/"

                calcultriangle1new.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                calcultriangle1new.chiffre5.Text = "/"

                calcultriangle1new.chiffre6.Text = "/"
                calcultriangle1new.resultat3.Text = "/"
                calcultriangle1new.resultat3.Enabled = False
            End If
            ' If both extra rows are missing, the total box is disabled as well, leaving the first
            ' row as the only exercise.
            If trd1 = 0 And trh1 = 0 Then

                calcultriangle1new.total.Text = "/"
                calcultriangle1new.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand gets the label nombrechiffre & " x";
            ' for example, nombrechiffre = 3 gives "3 x". Labels on rows shown as "/" are left
            ' untouched.
            If chiffremultiple = 1 Then

                calcultriangle1new.m1.Text = nombrechiffre & " x"

                calcultriangle1new.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then


                    calcultriangle1new.m3.Text = nombrechiffre & " x"

                    calcultriangle1new.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then

                    calcultriangle1new.m5.Text = nombrechiffre & " x"

                    calcultriangle1new.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If
        ' Second attempt, only if the first did not snap. It uses the same scan, but the slot is
        ' 30 px left of the candidate, and the candidate's g value may be anything from 1 to 4.
        ' The accepted value goes into chiffre2g and is paired with chiffre1d in the first row.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()

                            ' Example: a candidate at Left 200, Top 100 and a drop at Left 165,
                            ' Top 108 give 165 − 170 = −5 and 8. The piece therefore snaps to Left
                            ' 170, Top 100.
                            If triangle44_3.Top - ctrl.Top <= 10 And triangle44_3.Top - ctrl.Top >= -10 And triangle44_3.Left - (ctrl.Left - 30) <= 10 And triangle44_3.Left - (ctrl.Left - 30) >= -10 Then

                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg

                                    triangle44_3.Top = ctrl.Top
                                    triangle44_3.Left = ctrl.Left - 30
                                    triangle44_3.Enabled = False
                                    trg2 = 1
                                    gauche = 1

                                Else


                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' With the piece now left of its anchor, the other horizontal neighbour is looked for
            ' exactly 30 px to its left. Its d value must be 1 or 4, and it becomes chiffre3d,
            ' shown against chiffre1g in the second row.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()

                                ' The match is exact because the snap has just set Left and Top to
                                ' grid values.
                                If triangle44_3.Left - 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1


                                    Else

                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        triangle44_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' The same check below as in the first attempt: a locked piece 53 px down at the same
            ' Left, with h value 2 or 4, feeding chiffre4h and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle44_3.Top + 53 = ctrl3.Top And triangle44_3.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1


                                    Else

                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left

                                        triangle44_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If
            ' The same overlap scan as after the first attempt: a piece already at this exact spot
            ' undoes the drop.
            For h = 1 To 61
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then


                            If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And ctrl4.Name <> "triangle44_3" Then


                                triangle44_3.Enabled = True

                                triangle44_3.Top = triangle44_2.Top
                                triangle44_3.Left = triangle44_2.Left


                                triangle44_3.Enabled = True
                                Exit Sub


                            End If

                        End If

                    Next


                Next
            Next

            ' The second attempt's window pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b. It follows the same operation, "/" and
            ' label rules as the first window.
            If trg2 = 1 Then

                Dim calcultriangle1new As New calculseul

                calcultriangle1new.Show()

                If operation = 1 Then

                    calcultriangle1new.chiffre1.Text = chiffre2g

                    calcultriangle1new.chiffre2.Text = chiffre1d

                    calcultriangle1new.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' For subtraction, the larger of chiffre2g and chiffre1d goes first.
                    If chiffre2g > chiffre1d Then

                        calcultriangle1new.chiffre1.Text = chiffre2g

                        calcultriangle1new.chiffre2.Text = chiffre1d

                    Else
                        calcultriangle1new.chiffre1.Text = chiffre1d

                        calcultriangle1new.chiffre2.Text = chiffre2g
                    End If

                    calcultriangle1new.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcultriangle1new.chiffre1.Text = chiffre2g

                        calcultriangle1new.chiffre2.Text = chiffre1d

                    Else
                        calcultriangle1new.chiffre1.Text = chiffre1d

                        calcultriangle1new.chiffre2.Text = chiffre2g
                    End If

                    calcultriangle1new.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then


                        calcultriangle1new.chiffre1.Text = chiffre2g

                        calcultriangle1new.chiffre2.Text = chiffre1d
                    Else

                        calcultriangle1new.chiffre1.Text = chiffre1d

                        calcultriangle1new.chiffre2.Text = chiffre2g
                    End If


                    calcultriangle1new.signe1.Text = ":"
                End If

                ' The second row is filled only when the neighbour 30 px further left matched.
                If trd2 = 1 Then


                    If operation = 1 Then

                        calcultriangle1new.chiffre3.Text = chiffre3d

                        calcultriangle1new.chiffre4.Text = chiffre1g

                        calcultriangle1new.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then


                            calcultriangle1new.chiffre3.Text = chiffre3d

                            calcultriangle1new.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle1new.chiffre3.Text = chiffre1g

                            calcultriangle1new.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle1new.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcultriangle1new.chiffre3.Text = chiffre3d

                            calcultriangle1new.chiffre4.Text = chiffre1g
                        Else


                            calcultriangle1new.chiffre3.Text = chiffre1g

                            calcultriangle1new.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle1new.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then

                            calcultriangle1new.chiffre3.Text = chiffre3d

                            calcultriangle1new.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle1new.chiffre3.Text = chiffre1g

                            calcultriangle1new.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle1new.signe2.Text = ":"
                    End If

                End If

                ' The third row is filled only when the piece 53 px below matched.
                If trh2 = 1 Then


                    If operation = 1 Then

                        calcultriangle1new.chiffre5.Text = chiffre4h

                        calcultriangle1new.chiffre6.Text = chiffre1b

                        calcultriangle1new.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            calcultriangle1new.chiffre5.Text = chiffre4h

                            calcultriangle1new.chiffre6.Text = chiffre1b

                        Else
                            calcultriangle1new.chiffre5.Text = chiffre1b

                            calcultriangle1new.chiffre6.Text = chiffre4h
                        End If

                        calcultriangle1new.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcultriangle1new.chiffre5.Text = chiffre4h

                            calcultriangle1new.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle1new.chiffre5.Text = chiffre1b

                            calcultriangle1new.chiffre6.Text = chiffre4h
                        End If


                        calcultriangle1new.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then


                            calcultriangle1new.chiffre5.Text = chiffre4h

                            calcultriangle1new.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle1new.chiffre5.Text = chiffre1b

                            calcultriangle1new.chiffre6.Text = chiffre4h
                        End If

                        calcultriangle1new.signe3.Text = ":"
                    End If

                End If

                ' Unmatched rows are shown as "/" and disabled, exactly as in the first window.
                If trd2 = 0 Then

                    calcultriangle1new.chiffre3.Text = "/"

                    calcultriangle1new.chiffre4.Text = "/"
                    calcultriangle1new.resultat2.Text = "/"

                    calcultriangle1new.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    calcultriangle1new.chiffre5.Text = "/"

                    calcultriangle1new.chiffre6.Text = "/"
                    calcultriangle1new.resultat3.Text = "/"
                    calcultriangle1new.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    calcultriangle1new.total.Text = "/"
                    calcultriangle1new.total.Enabled = False
                End If

                ' The multiplier labels cover only the rows that were actually filled.
                If chiffremultiple = 1 Then

                    calcultriangle1new.m1.Text = nombrechiffre & " x"

                    calcultriangle1new.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        calcultriangle1new.m3.Text = nombrechiffre & " x"

                        calcultriangle1new.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then

                        calcultriangle1new.m5.Text = nombrechiffre & " x"

                        calcultriangle1new.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If
        ' Third attempt, only if neither horizontal snap happened: place the piece directly above
        ' a locked candidate, 53 px higher at the same Left. The candidate's h value must be 2 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            couleur_triangle()
                            ' Top − ctrl.Top + 53 is the offset from the slot at ctrl.Top − 53.
                            ' Example: a candidate at Left 200, Top 100 and a drop at Left 205,
                            ' Top 40 give 40 − 100 + 53 = −7 and 5, so the piece snaps to Top 47,
                            ' Left 200.
                            If triangle44_3.Top - ctrl.Top + 53 <= 10 And triangle44_3.Top - ctrl.Top + 53 >= -10 And triangle44_3.Left - ctrl.Left <= 10 And triangle44_3.Left - ctrl.Left >= -10 Then

                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()
                                    chiffre2h = chiffreh

                                    triangle44_3.Top = ctrl.Top - 53
                                    triangle44_3.Left = ctrl.Left
                                    triangle44_3.Enabled = False

                                    trg3 = 1

                                Else


                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next
            ' From the new spot, neighbours on both sides are checked. On the left (30 px), a d
            ' value of 1 or 4 goes into chiffre3d; on the right (30 px), a g value from 1 to 4
            ' goes into chiffre3g. Either match sets trd3, and a mismatch on either side undoes
            ' the drop.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()

                                ' An exact match again, since the snap above has already aligned
                                ' the piece.
                                If triangle44_3.Left - 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1


                                    Else

                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        triangle44_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()

                                ' This is the right-hand side of the same row, so it sets the same
                                ' trd3 flag as the left-hand check.
                                If triangle44_3.Left + 30 = ctrl3.Left And triangle44_3.Top = ctrl3.Top Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1


                                    Else

                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left

                                        triangle44_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If
            ' The same overlap scan, now for the spot above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then


                            If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And ctrl4.Name <> "triangle44_3" Then


                                triangle44_3.Enabled = True

                                triangle44_3.Top = triangle44_2.Top
                                triangle44_3.Left = triangle44_2.Left


                                triangle44_3.Enabled = True
                                Exit Sub


                            End If

                        End If

                    Next


                Next
            Next
            ' The third attempt's window shows chiffre2h against chiffre1b in the first row and
            ' chiffre3d against chiffre1g in the second.
            If trg3 = 1 Then
                Dim calcultriangle1new As New calculseul

                calcultriangle1new.Show()

                If operation = 1 Then

                    calcultriangle1new.chiffre1.Text = chiffre2h

                    calcultriangle1new.chiffre2.Text = chiffre1b


                    calcultriangle1new.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' For subtraction, the larger of chiffre2h and chiffre1b goes first.
                    If chiffre2h > chiffre1b Then


                        calcultriangle1new.chiffre1.Text = chiffre2h

                        calcultriangle1new.chiffre2.Text = chiffre1b

                    Else

                        calcultriangle1new.chiffre1.Text = chiffre1b

                        calcultriangle1new.chiffre2.Text = chiffre2h
                    End If

                    calcultriangle1new.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        calcultriangle1new.chiffre1.Text = chiffre2h

                        calcultriangle1new.chiffre2.Text = chiffre1b

                    Else

                        calcultriangle1new.chiffre1.Text = chiffre1b

                        calcultriangle1new.chiffre2.Text = chiffre2h
                    End If

                    calcultriangle1new.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2h > chiffre1b Then


                        calcultriangle1new.chiffre1.Text = chiffre2h

                        calcultriangle1new.chiffre2.Text = chiffre1b
                    Else
                        calcultriangle1new.chiffre1.Text = chiffre1b

                        calcultriangle1new.chiffre2.Text = chiffre2h
                    End If

                    calcultriangle1new.signe1.Text = ":"
                End If

                If trd3 = 1 Then


                    If operation = 1 Then

                        calcultriangle1new.chiffre3.Text = chiffre3d

                        calcultriangle1new.chiffre4.Text = chiffre1g

                        calcultriangle1new.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcultriangle1new.chiffre3.Text = chiffre3d

                            calcultriangle1new.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle1new.chiffre3.Text = chiffre1g

                            calcultriangle1new.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle1new.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then


                            calcultriangle1new.chiffre3.Text = chiffre3d

                            calcultriangle1new.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle1new.chiffre3.Text = chiffre1g

                            calcultriangle1new.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle1new.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then


                            calcultriangle1new.chiffre3.Text = chiffre3d

                            calcultriangle1new.chiffre4.Text = chiffre1g
                        Else


                            calcultriangle1new.chiffre3.Text = chiffre1g

                            calcultriangle1new.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle1new.signe2.Text = ":"
                    End If

                End If

                ' trh3 is cleared at the start and is not set anywhere in this handler, so this
                ' window's third row is always shown as "/".
                If trh3 = 1 Then


                    If operation = 1 Then
                        calcultriangle1new.chiffre5.Text = chiffre4h

                        calcultriangle1new.chiffre6.Text = chiffre1b

                        calcultriangle1new.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcultriangle1new.chiffre5.Text = chiffre4h

                            calcultriangle1new.chiffre6.Text = chiffre1b
                        Else

                            calcultriangle1new.chiffre5.Text = chiffre1b

                            calcultriangle1new.chiffre6.Text = chiffre4h
                        End If

                        calcultriangle1new.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcultriangle1new.chiffre5.Text = chiffre4h

                            calcultriangle1new.chiffre6.Text = chiffre1b
                        Else

                            calcultriangle1new.chiffre5.Text = chiffre1b

                            calcultriangle1new.chiffre6.Text = chiffre4h
                        End If


                        calcultriangle1new.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then

                            calcultriangle1new.chiffre5.Text = chiffre4h

                            calcultriangle1new.chiffre6.Text = chiffre1b
                        Else

                            calcultriangle1new.chiffre5.Text = chiffre1b

                            calcultriangle1new.chiffre6.Text = chiffre4h
                        End If


                        calcultriangle1new.signe3.Text = ":"
                    End If

                End If

                ' The "/" and disable rules are the same as in the other two windows, now driven
                ' by trd3 and trh3.
                If trd3 = 0 Then

                    calcultriangle1new.chiffre3.Text = "/"

                    calcultriangle1new.chiffre4.Text = "/"
                    calcultriangle1new.resultat2.Text = "/"

                    calcultriangle1new.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    calcultriangle1new.chiffre5.Text = "/"

                    calcultriangle1new.chiffre6.Text = "/"
                    calcultriangle1new.resultat3.Text = "/"
                    calcultriangle1new.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    calcultriangle1new.total.Text = "/"
                    calcultriangle1new.total.Enabled = False
                End If

                ' The m1 and m2 labels are always set here; m3 and m4 depend on trd3.
                If chiffremultiple = 1 Then
                    calcultriangle1new.m1.Text = nombrechiffre & " x"

                    calcultriangle1new.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calcultriangle1new.m3.Text = nombrechiffre & " x"

                        calcultriangle1new.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calcultriangle1new.m5.Text = nombrechiffre & " x"

                        calcultriangle1new.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Each accepted drop counts once, whichever attempt snapped: compteurtriangle goes up by
        ' one and is written to compteur. Drops rejected for colour or overlap have already
        ' returned.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt snapped, so the piece goes back to triangle44_2's position and the counter
        ' stays as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle44_3.Top = triangle44_2.Top
            triangle44_3.Left = triangle44_2.Left


        End If

    End Sub


End Class
