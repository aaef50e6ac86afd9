' Snaps the dragged piece triangle31_6 onto the board when a mouse button is released over it; a
' right-button release instead swaps it for triangle31_1. Three anchor placements are tried in
' order: 30 px to the right of a placed odd-suffixed piece, 30 px to its left, or 53 px below it.
' The first anchor found stops the search, and the other two touching spots are then checked for
' placed pieces. couleur_triangle turns the key in couleur1 into a couleur value, which must be
' one of the values accepted for that edge. chiffrage turns the key in chiffre into a number,
' which is paired with one of this piece's own numbers (chiffre1g, chiffre1d, chiffre1h) in a new
' calculseul window, using the sign chosen by operation. A wrong couleur or an occupied spot sends
' the piece back to triangle31_1's position; a complete placement leaves it disabled and
' increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release. The three placement blocks below run in a fixed order: the
    ''' second runs only while trg1 is still 0, and the third only while trg1 and trg2 are both 0. A
    ''' +30 anchor therefore takes priority over a -30 anchor, and both take priority over an anchor
    ''' above.
    ''' </summary>
    Private Sub triangle31_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_6.MouseUpEvent
        ' A right-button release hides this piece and shows triangle31_1 in its place. All snapping
        ' is skipped, because the code below does not run.
        If (e.button = 2) Then
            triangle31_6.Visible = False
            triangle31_1.Visible = True
            ' Brings the swapped-in piece to the top of the z-order so it is drawn over any
            ' control it overlaps.
            triangle31_1.BringToFront()
            Exit Sub


        End If

        ' A left-button release ends the drag. Position checks follow for any button but the right
        ' one.
        If (e.button = 1) Then
            ' _mouseDown is a field shared with the drag handling. Only a left release clears it,
            ' although the placement checks below run for other buttons too.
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

        ' These are this piece's fixed numbers, one per edge suffix. Each calculseul row pairs one
        ' of them with the number chiffrage returns for the touching neighbour's edge.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 2

        ' First anchor search. It covers the odd-suffixed names triangle1_1 to triangle61_5
        ' (suffixes 1, 3, 5), which is 183 names. triangle31_6 has suffix 6, so it can never be
        ' its own anchor. Each name costs a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is a piece already placed on the board. The height
                        ' test allows snapping only while this piece's top is more than
                        ' triangle1_1.Height above socle1's top; lower drops find no anchor and
                        ' are sent back at the end.
                        If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at position 9 skips the 8-character prefix "triangle",
                            ' so triangle12_3 gives the key coul12_3d. A length of 12 covers
                            ' whatever characters remain.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested after this call, so couleur1 must be set first.
                            ' The call runs for every placed candidate, even one far from the drop
                            ' point.
                            couleur_triangle()

                            ' Accepts a drop within 10 px on both axes of the spot 30 px to the
                            ' right of the anchor. Example: an anchor at Left 100, Top 200 and a
                            ' drop at Left 137, Top 195 give differences 7 and -5, both within
                            ' ±10, so the piece snaps to Left 130, Top 200.
                            If triangle31_6.Top - ctrl.Top <= 10 And triangle31_6.Top - ctrl.Top >= -10 And triangle31_6.Left - (ctrl.Left + 30) <= 10 And triangle31_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 2 or 4 is accepted on the anchor's d edge. Any
                                ' other value rejects the whole drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffred is read straight after this call and is needed for
                                    ' the first row of the window, which is why it is copied into
                                    ' chiffre2d here.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates lets the neighbour and overlap
                                    ' checks below compare positions with strict equality rather
                                    ' than a tolerance.
                                    triangle31_6.Top = ctrl.Top
                                    triangle31_6.Left = ctrl.Left + 30

                                    ' Disabled is the same state the searches use to recognise
                                    ' placed pieces, so this piece now counts as placed.
                                    triangle31_6.Enabled = False


                                    ' The search does not stop here. Any remaining candidates are
                                    ' tested against the new, snapped position.
                                    trg1 = 1

                                Else


                                    ' A wrong couleur returns the piece to triangle31_1's position
                                    ' and leaves the handler. The neighbour checks, the calculseul
                                    ' window and the counter update are all skipped.
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next



        ' Second neighbour: a placed odd-suffixed piece whose Left is exactly 30 px greater than
        ' this piece's, so it sits on the opposite side from the anchor. Its g edge must have
        ' couleur 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' couleur_triangle runs for every placed piece before the position
                                ' test, but only the couleur computed for a control at the
                                ' matching spot is acted on.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' With the piece snapped to Left 130, Top 200, only a placed piece
                                ' at exactly Left 160, Top 200 matches.
                                If triangle31_6.Left + 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' Kept for the second calculseul row, where it is paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' A wrong couleur here undoes the snap. The piece returns
                                        ' to triangle31_1's position and is re-enabled so it can
                                        ' be dragged again.
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left

                                        triangle31_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Third neighbour: a placed odd-suffixed piece 53 px higher at the same Left, whose b edge
        ' must have couleur 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                ' Example: the piece at Left 130, Top 200 matches only a placed
                                ' control at Left 130, Top 147.
                                If triangle31_6.Top - 53 = ctrl3.Top And triangle31_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()

                                        ' Kept for the third calculseul row, where it is paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb


                                        trh1 = 1

                                    Else

                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left

                                        triangle31_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If

        ' Overlap check over the even-suffixed pieces (2, 4, 6). If another placed even piece
        ' already sits at exactly these coordinates, the drop is undone. triangle31_6 was disabled
        ' when it snapped, so the name test is needed to stop it matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then

                                ' Re-enabling the piece clears the placed state set when it
                                ' snapped, so it can be picked up again.
                                triangle31_6.Enabled = True

                                triangle31_6.Top = triangle31_1.Top
                                triangle31_6.Left = triangle31_1.Left

                                triangle31_6.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reaching this point with trg1 = 1 means every check passed, because each failure exits
        ' early. The first row of the window is always filled; rows two and three depend on trd1
        ' and trh1.
        If trg1 = 1 Then 'triangle pleins

            Dim calcul As calculseul

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangle 3d bleus
            calcul = New calculseul
            ' Each successful drop opens its own calculseul window. Earlier windows are not closed
            ' by this handler.
            calcul.Show()

            ' Timer2 is started and valide.Text is set to "1" every time a calculseul window is
            ' opened from this handler.
            Timer2.Enabled = True

            valide.Text = "1"

            ' operation selects the sign shown: 1 "+", 2 "-", 3 "x", 4 ":". For "+" the
            ' neighbour's number is always shown first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the larger number is shown first. For example, chiffre2d = 3 against
                ' chiffre1g = 2 gives 3 - 2. On a tie the Else branch puts chiffre1g first, which
                ' shows the same values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int gives 1 or 2 with roughly equal odds, which picks the operand
                ' order.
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
                ' ":" uses the same larger-first order as "-", so the bigger number is always on
                ' the left.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            '''''''''''''''''''''''''''''''''''''''''''''' triangle 3d rouges

            If trd1 = 1 Then
                ' Second row: chiffre3g from the neighbour on the far side, paired with chiffre1d,
                ' using the same ordering rules as the first row.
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
                    ' Each row reseeds and flips independently, so the three rows can end up in
                    ' different operand orders.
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

            '''''''''''''''''''''''''''''''''''''''''''''''''''''triangle 3d noirs

            If trh1 = 1 Then
                ' Third row: chiffre4b from the piece above, paired with chiffre1h.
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

            ' A row with no neighbour shows "/" in every box, and its result box is disabled so it
            ' takes no input.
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

            ' When only the first row is present, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each present row gets nombrechiffre followed by " x" in
            ' front of both operands. Labels for absent rows are left unchanged.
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

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' triangles gauche

        If trg1 = 0 Then


            ' Second placement, tried only when the first found no anchor. It looks for the spot
            ' 30 px to the left of a placed odd-suffixed piece and tests that anchor's g edge,
            ' which must have couleur 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a drop at Left 75,
                                ' Top 206 give differences 5 and 6, so the piece snaps to Left 70,
                                ' Top 200.
                                If triangle31_6.Top - ctrl.Top <= 10 And triangle31_6.Top - ctrl.Top >= -10 And triangle31_6.Left - (ctrl.Left - 30) <= 10 And triangle31_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' Kept for the first row of this placement's window, where
                                        ' it is paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle31_6.Top = ctrl.Top
                                        triangle31_6.Left = ctrl.Left - 30

                                        triangle31_6.Enabled = False


                                        trg2 = 1
                                        ' gauche is set only in this block, and unlike the tr*
                                        ' flags it is not reset at the start of the handler.
                                        gauche = 1

                                    Else


                                        ' As in the first block, a wrong couleur on the anchor
                                        ' sends the piece back and ends the handler.
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second neighbour: a placed piece exactly 30 px left of the snapped piece, on the
            ' side opposite the anchor, whose d edge must have couleur 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' With the piece snapped to Left 70, Top 200, only a placed
                                    ' control at Left 40, Top 200 matches.
                                    If triangle31_6.Left - 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' Kept for the second row, paired with chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left

                                            triangle31_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Third neighbour, tested as in the first block: the piece 53 px above with b couleur
            ' 3 or 4. It writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle31_6.Top - 53 = ctrl3.Top And triangle31_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left

                                            triangle31_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The same overlap check against placed even-suffixed pieces, run again for the new
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then

                                    triangle31_6.Enabled = True

                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left

                                    triangle31_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second placement. Its rows pair chiffre2g with chiffre1d, chiffre3d
            ' with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then 'triangle pleins

                Dim calcul2 As calculseul


                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangle 3d bleus

                calcul2 = New calculseul
                calcul2.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' As in the first window, "-" and ":" put the larger value first, and "x"
                    ' picks the order at random.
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

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangles 3d rouges

                If trd2 = 1 Then
                    ' The second row is filled only when the far-side neighbour was found.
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

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangles 3d noirs

                If trh2 = 1 Then
                    ' The third row is filled only when the piece above was found.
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

                ' Missing rows are blanked with "/" and disabled, the same as in the first window.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The same nombrechiffre prefixes, added only for rows that were filled.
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

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' gauche bas
        If trg1 = 0 And trg2 = 0 Then


            ' Third placement, tried only when neither side placement found an anchor. It looks
            ' for the spot 53 px below a placed odd-suffixed piece and tests that anchor's b edge,
            ' which must have couleur 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' The tolerance applies to Top - ctrl.Top - 53. Example: an anchor
                                ' at Left 100, Top 147 and a drop at Left 96, Top 205 give 5 and
                                ' -4, so the piece snaps to Left 100, Top 200.
                                If triangle31_6.Top - ctrl.Top - 53 <= 10 And triangle31_6.Top - ctrl.Top - 53 >= -10 And triangle31_6.Left - ctrl.Left <= 10 And triangle31_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()

                                        chiffre2b = chiffreb

                                        triangle31_6.Top = ctrl.Top + 53
                                        triangle31_6.Left = ctrl.Left

                                        ' Marks the piece as placed before the side-neighbour
                                        ' checks, which may undo this by re-enabling it.
                                        triangle31_6.Enabled = False


                                        trg3 = 1

                                    Else
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor above, both side spots are checked. This first one is 30 px to the
            ' left and needs d couleur 2 or 4 (trd3).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' Example: the piece at Left 100, Top 200 matches a placed
                                    ' control at Left 70, Top 200.
                                    If triangle31_6.Left - 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left

                                            triangle31_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The other side spot is 30 px to the right and needs g couleur 1 or 4 (trh3).
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' Example: the piece at Left 100, Top 200 matches a placed
                                    ' control at Left 130, Top 200.
                                    If triangle31_6.Left + 30 = ctrl3.Left And triangle31_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            ' Kept for the third row, paired with chiffre1d.
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left

                                            triangle31_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The overlap check once more, against placed even-suffixed pieces at exactly these
            ' coordinates.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then

                                    triangle31_6.Enabled = True

                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left

                                    triangle31_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third placement. Its rows pair chiffre2b with chiffre1h, chiffre3d
            ' with chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then 'triangle pleins


                Dim calcul3 As calculseul

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangle 3d bleus

                calcul3 = New calculseul
                calcul3.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                ' The first row is always filled here because the anchor above was found.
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

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangles rouges
                If trd3 = 1 Then
                    ' The second row comes from the neighbour 30 px to the left.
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

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangles noirs
                If trh3 = 1 Then
                    ' The third row comes from the neighbour 30 px to the right.
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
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

                ' Missing rows are blanked and disabled, the same as in the other two windows.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The same nombrechiffre prefixes, added only for the rows that were filled.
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

        ' When no anchor block succeeded, the piece is still where it was dropped and is moved
        ' back to triangle31_1's position. It was not disabled during this call, so Enabled needs
        ' no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_6.Top = triangle31_1.Top
            triangle31_6.Left = triangle31_1.Left
        End If

        ' Execution reaches this point with an anchor flag set only after every neighbour and
        ' overlap check passed, so the counter counts completed placements. compteur shows the new
        ' total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
