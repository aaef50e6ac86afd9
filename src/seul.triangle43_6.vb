' Handles the mouse release on the draggable piece triangle43_6 in the seul form: a right click
' swaps it for triangle43_1, and any other release tries to snap it next to a piece already placed
' in Panel1 and, if the spot is free, opens a calculseul window showing the sums to solve. Three
' placement paths are tried in turn: the piece to the right of a placed piece, then to its left,
' then beneath it, each later path running only when the earlier ones found no anchor. Side values
' travel through shared form fields: couleur1 is set before couleur_triangle and couleur is read
' after it, and chiffre is set before chiffrage and chiffred, chiffreg or chiffreb is read after
' it. Placed pieces are recognised by the name pattern triangleN_M plus Enabled = False, and the
' trg/trd/trh flags record which sides matched during this single release.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per release and either leaves the piece snapped and disabled, sends it back to
    ''' triangle43_1's position, or swaps it out entirely; every early Exit Sub skips both the
    ''' calculation window and the placement counter at the end.
    ''' </summary>
    Private Sub triangle43_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_6.MouseUpEvent
        ' Button value 2 is the right button: the piece is hidden and triangle43_1 is shown on
        ' top, with no snapping or counting.
        If e.button = 2 Then
            triangle43_6.Visible = False
            triangle43_1.Visible = True
            triangle43_1.BringToFront()
            Exit Sub
        End If
        ' Button value 1 is the left button; clearing _mouseDown ends the drag state, and any
        ' other button value leaves it untouched but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are shared form fields, so they are cleared here to stop a match from an
        ' earlier release on any piece leaking into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed operand values for this piece's own three sides, paired later with the neighbour's
        ' value on the touching side: chiffre1g with a left-hand neighbour's d value, chiffre1d
        ' with a right-hand neighbour's g value, chiffre1h with the value read from the piece
        ' above.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1h = 4
        ' Path 1 looks for an anchor the piece sits just to the right of; only odd suffixes 1, 3
        ' and 5 of pieces 1 to 61 are candidates, while the even suffixes are used only in the
        ' occupancy check further down.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is built as a string and matched against every control in Panel1, so a
                ' name with no such control simply never matches.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls count as placed pieces, and the piece must sit above
                        ' socle1 by at least one triangle height, so a piece dropped on or near
                        ' the base never snaps through this path.
                        If ctrl.Enabled = False And triangle43_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d; the length of 12 is large enough to
                            ' keep the whole suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A tolerance of 10 pixels on each axis around the slot 30 pixels to
                            ' the right of the anchor: with the anchor at Top 100, Left 200, a
                            ' drop at Top 105, Left 235 gives differences 5 and 5 and matches,
                            ' while Left 241 gives 11 and does not.
                            If ((triangle43_6.Top - ctrl.Top) <= 10 And (triangle43_6.Top - ctrl.Top) >= -10) And ((triangle43_6.Left - (ctrl.Left + 30)) <= 10 And (triangle43_6.Left - (ctrl.Left + 30)) >= -10) Then

                                ' The anchor's d side accepts colour values 1 to 4; any other
                                ' value from couleur_triangle rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the coul name in chiffre into the anchor's
                                    ' right-side value, copied into chiffre2d before the next
                                    ' lookup overwrites chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because every later
                                    ' neighbour and occupancy test compares positions with plain
                                    ' equality, no tolerance.
                                    triangle43_6.Top = ctrl.Top
                                    triangle43_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so the searches in this
                                    ' method and in other pieces' handlers treat it as an anchor
                                    ' from now on.
                                    triangle43_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A nearby anchor with a rejected colour sends the piece back
                                    ' to triangle43_1's position; the piece is still enabled at
                                    ' this point because the snap lines never ran.
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only after a path-1 snap: looks for a second placed piece exactly 30 pixels further
        ' right, whose g side faces this piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality: after a snap to Left 230, a placed piece at Left
                                ' 260 with the same Top counts as the right-hand neighbour.
                                If triangle43_6.Left + 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                    ' The g side of the right-hand neighbour only accepts colour
                                    ' values 1 or 4, a narrower set than the d side above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A bad colour on the neighbour undoes the snap: the piece
                                        ' returns to triangle43_1's position and is re-enabled so
                                        ' it can be dragged again.
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Also only after a path-1 snap: looks for a placed piece exactly 53 pixels above, whose b
        ' side is read.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With the piece at Top 300, the piece above must sit at Top 247
                                ' with the same Left.
                                If triangle43_6.Top - 53 = ctrl3.Top And triangle43_6.Left = ctrl3.Left Then
                                    ' The b side of the piece above only accepts colour values 2
                                    ' or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the even suffixes 2, 4 and 6: if any other disabled piece already
        ' sits at exactly this position, the drop is undone and nothing is counted.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle43_6 from colliding with itself, since
                            ' it is also an even-suffix piece and is disabled after a snap.
                            If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And (ctrl4.Name <> "triangle43_6") Then
                                triangle43_6.Enabled = True
                                triangle43_6.Top = triangle43_1.Top
                                triangle43_6.Left = triangle43_1.Left
                                triangle43_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only when path 1 snapped and the spot was free; row one is always filled, rows
        ' two and three only when their neighbour matched.
        If trg1 = 1 Then
            Dim calculss As calculseul
            ' A fresh calculseul window is created on every successful drop and shown before its
            ' labels are written.
            calculss = New calculseul
            calculss.Show()
            ' Timer2 and the "1" in valide are set on every successful drop in each of the three
            ' paths.
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row one pairs the anchor's right value chiffre2d with this piece's chiffre1g; if
            ' operation holds none of 1 to 4, no operands or sign are written for the row.
            If operation = 1 Then

                calculss.chiffre1.Text = chiffre2d
                calculss.chiffre2.Text = chiffre1g
                calculss.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first: with chiffre2d at 5 and chiffre1g at 3,
                ' chiffre1 shows 5 and chiffre2 shows 3; on a tie the else branch puts chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    calculss.chiffre1.Text = chiffre2d
                    calculss.chiffre2.Text = chiffre1g
                Else
                    calculss.chiffre1.Text = chiffre1g
                    calculss.chiffre2.Text = chiffre2d
                End If
                calculss.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before the order of the two factors
                ' is chosen.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2; for example Rnd 0.7 gives 2.4 and mul 2, which puts chiffre1g first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculss.chiffre1.Text = chiffre2d
                    calculss.chiffre2.Text = chiffre1g
                Else
                    calculss.chiffre1.Text = chiffre1g
                    calculss.chiffre2.Text = chiffre2d
                End If
                calculss.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands the same way as subtraction, larger first, shown
                ' with the ":" sign.
                If chiffre2d > chiffre1g Then
                    calculss.chiffre1.Text = chiffre2d
                    calculss.chiffre2.Text = chiffre1g
                Else
                    calculss.chiffre1.Text = chiffre1g
                    calculss.chiffre2.Text = chiffre2d
                End If
                calculss.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's left value chiffre3g with this piece's
            ' chiffre1d, using the same operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculss.chiffre3.Text = chiffre3g
                    calculss.chiffre4.Text = chiffre1d
                    calculss.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculss.chiffre3.Text = chiffre3g
                        calculss.chiffre4.Text = chiffre1d
                    Else
                        calculss.chiffre3.Text = chiffre1d
                        calculss.chiffre4.Text = chiffre3g
                    End If
                    calculss.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculss.chiffre3.Text = chiffre3g
                        calculss.chiffre4.Text = chiffre1d
                    Else
                        calculss.chiffre3.Text = chiffre1d
                        calculss.chiffre4.Text = chiffre3g
                    End If
                    calculss.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculss.chiffre3.Text = chiffre3g
                        calculss.chiffre4.Text = chiffre1d
                    Else
                        calculss.chiffre3.Text = chiffre1d
                        calculss.chiffre4.Text = chiffre3g
                    End If
                    calculss.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the upper piece's value chiffre4b with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculss.chiffre5.Text = chiffre4b
                    calculss.chiffre6.Text = chiffre1h
                    calculss.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculss.chiffre5.Text = chiffre4b
                        calculss.chiffre6.Text = chiffre1h
                    Else
                        calculss.chiffre5.Text = chiffre1h
                        calculss.chiffre6.Text = chiffre4b
                    End If
                    calculss.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculss.chiffre5.Text = chiffre4b
                        calculss.chiffre6.Text = chiffre1h
                    Else
                        calculss.chiffre5.Text = chiffre1h
                        calculss.chiffre6.Text = chiffre4b
                    End If
                    calculss.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculss.chiffre5.Text = chiffre4b
                        calculss.chiffre6.Text = chiffre1h
                    Else
                        calculss.chiffre5.Text = chiffre1h
                        calculss.chiffre6.Text = chiffre4b
                    End If
                    calculss.signe3.Text = ":"
                End If
            End If
            ' A side with no neighbour gets "/" in both operand labels and its result box is
            ' disabled, so only the matched sums can be answered.
            If trd1 = 0 Then
                calculss.chiffre3.Text = "/"
                calculss.chiffre4.Text = "/"
                calculss.resultat2.Text = "/"
                calculss.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculss.chiffre5.Text = "/"
                calculss.chiffre6.Text = "/"
                calculss.resultat3.Text = "/"
                calculss.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, leaving a single sum.
            If trd1 = 0 And trh1 = 0 Then
                calculss.total.Text = "/"
                calculss.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled operand label gets the nombrechiffre prefix
            ' followed by " x"; m1 and m2 are always filled here because row one always exists.
            If chiffremultiple = 1 Then
                calculss.m1.Text = nombrechiffre & " x"
                calculss.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculss.m3.Text = nombrechiffre & " x"
                    calculss.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculss.m5.Text = nombrechiffre & " x"
                    calculss.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Path 2 runs only when path 1 found no anchor and places the piece just to the left of a
        ' placed piece, reading that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The g side is read here, giving names like coul12_3g for
                                ' triangle12_3.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The slot is 30 pixels to the left of the anchor, with 10 pixels
                                ' of tolerance: anchor at Left 200 means a drop at Left 165
                                ' matches (difference -5).
                                If ((triangle43_6.Top - ctrl.Top) <= 10 And (triangle43_6.Top - ctrl.Top) >= -10) And ((triangle43_6.Left - (ctrl.Left - 30)) <= 10 And (triangle43_6.Left - (ctrl.Left - 30)) >= -10) Then
                                    ' An anchor's g side only accepts colour values 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_6.Top = ctrl.Top
                                        triangle43_6.Left = ctrl.Left - 30
                                        triangle43_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this path.
                                        gauche = 1
                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Only after a path-2 snap: looks for a placed piece exactly 30 pixels further left,
            ' whose d side faces this piece.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_6.Left - 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                        ' The left-hand neighbour's d side accepts colour values 1
                                        ' to 4.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Rejection restores the piece's start position and
                                            ' re-enables it because the snap had disabled it.
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' As in path 1, the piece exactly 53 pixels above supplies a b value accepted only for
            ' colours 2 or 4; chiffre4b is the same shared field path 1 uses.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle43_6.Top - 53 = ctrl3.Top And triangle43_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same occupancy test as in path 1, rerun after the path-2 snap, since the new
            ' position may already hold an even-suffix piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And (ctrl4.Name <> "triangle43_6") Then
                                    triangle43_6.Enabled = True
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Path 2's window pairs the anchor's left value chiffre2g with this piece's chiffre1d
            ' in row one, mirroring path 1 with the sides swapped.
            If trg2 = 1 Then
                Dim calculss As calculseul
                calculss = New calculseul
                calculss.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculss.chiffre1.Text = chiffre2g
                    calculss.chiffre2.Text = chiffre1d
                    calculss.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g at 2 and chiffre1d at 3, the else branch shows 3 first and 2
                    ' second, keeping subtraction results non-negative.
                    If chiffre2g > chiffre1d Then
                        calculss.chiffre1.Text = chiffre2g
                        calculss.chiffre2.Text = chiffre1d
                    Else
                        calculss.chiffre1.Text = chiffre1d
                        calculss.chiffre2.Text = chiffre2g
                    End If
                    calculss.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculss.chiffre1.Text = chiffre2g
                        calculss.chiffre2.Text = chiffre1d
                    Else
                        calculss.chiffre1.Text = chiffre1d
                        calculss.chiffre2.Text = chiffre2g
                    End If
                    calculss.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculss.chiffre1.Text = chiffre2g
                        calculss.chiffre2.Text = chiffre1d
                    Else
                        calculss.chiffre1.Text = chiffre1d
                        calculss.chiffre2.Text = chiffre2g
                    End If
                    calculss.signe1.Text = ":"
                End If
                ' Row two pairs the left-hand neighbour's right value chiffre3d with this piece's
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculss.chiffre3.Text = chiffre3d
                        calculss.chiffre4.Text = chiffre1g
                        calculss.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = ":"
                    End If
                End If
                ' Row three is built the same way as in path 1, from chiffre4b and chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculss.chiffre5.Text = chiffre4b
                        calculss.chiffre6.Text = chiffre1h
                        calculss.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculss.chiffre5.Text = chiffre4b
                            calculss.chiffre6.Text = chiffre1h
                        Else
                            calculss.chiffre5.Text = chiffre1h
                            calculss.chiffre6.Text = chiffre4b
                        End If
                        calculss.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculss.chiffre5.Text = chiffre4b
                            calculss.chiffre6.Text = chiffre1h
                        Else
                            calculss.chiffre5.Text = chiffre1h
                            calculss.chiffre6.Text = chiffre4b
                        End If
                        calculss.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculss.chiffre5.Text = chiffre4b
                            calculss.chiffre6.Text = chiffre1h
                        Else
                            calculss.chiffre5.Text = chiffre1h
                            calculss.chiffre6.Text = chiffre4b
                        End If
                        calculss.signe3.Text = ":"
                    End If
                End If

                ' Empty rows are blanked and disabled with the path-2 flags trd2 and trh2.
                If trd2 = 0 Then
                    calculss.chiffre3.Text = "/"
                    calculss.chiffre4.Text = "/"
                    calculss.resultat2.Text = "/"
                    calculss.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculss.chiffre5.Text = "/"
                    calculss.chiffre6.Text = "/"
                    calculss.resultat3.Text = "/"
                    calculss.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculss.total.Text = "/"
                    calculss.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same row rules as in path 1.
                If chiffremultiple = 1 Then
                    calculss.m1.Text = nombrechiffre & " x"
                    calculss.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculss.m3.Text = nombrechiffre & " x"
                        calculss.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculss.m5.Text = nombrechiffre & " x"
                        calculss.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Path 3 runs only when neither side-by-side placement found an anchor and places the
        ' piece directly beneath a placed piece, reading that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The slot is 53 pixels below the anchor with 10 pixels of
                                ' tolerance: anchor at Top 100 means a drop at Top 160 gives 160 -
                                ' 100 - 53 = 7 and matches, while Left must be within 10 of the
                                ' anchor's Left.
                                If ((triangle43_6.Top - ctrl.Top - 53) <= 10 And (triangle43_6.Top - ctrl.Top - 53) >= -10) And ((triangle43_6.Left - ctrl.Left) <= 10 And (triangle43_6.Left - ctrl.Left) >= -10) Then
                                    ' The anchor's b side accepts colour values 2 or 4 only.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is snapped exactly 53 pixels below the anchor
                                        ' so the exact-position tests that follow line up.
                                        triangle43_6.Top = ctrl.Top + 53
                                        triangle43_6.Left = ctrl.Left
                                        triangle43_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Only after a path-3 snap: a placed piece exactly 30 pixels to the left supplies its
            ' d value, accepted for colours 1 to 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_6.Left - 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Only after a path-3 snap: a placed piece exactly 30 pixels to the right supplies its
            ' g value, accepted for colours 1 or 4; it is stored in chiffre4g, not chiffre4b.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_6.Left + 30 = ctrl3.Left And triangle43_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy test as the other paths, undoing the path-3 snap if another placed
            ' piece already holds the spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And (ctrl4.Name <> "triangle43_6") Then
                                    triangle43_6.Enabled = True
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Path 3's window pairs the upper anchor's value chiffre2b with chiffre1h in row one,
            ' the left neighbour's chiffre3d with chiffre1g in row two, and the right neighbour's
            ' chiffre4g with chiffre1d in row three.
            If trg3 = 1 Then
                Dim calculss As calculseul
                calculss = New calculseul
                calculss.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculss.chiffre1.Text = chiffre2b
                    calculss.chiffre2.Text = chiffre1h
                    calculss.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction, as in the other paths: chiffre2b at 6
                    ' and chiffre1h at 4 show 6 then 4.
                    If chiffre2b > chiffre1h Then
                        calculss.chiffre1.Text = chiffre2b
                        calculss.chiffre2.Text = chiffre1h
                    Else
                        calculss.chiffre1.Text = chiffre1h
                        calculss.chiffre2.Text = chiffre2b
                    End If
                    calculss.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculss.chiffre1.Text = chiffre2b
                        calculss.chiffre2.Text = chiffre1h
                    Else
                        calculss.chiffre1.Text = chiffre1h
                        calculss.chiffre2.Text = chiffre2b
                    End If
                    calculss.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculss.chiffre1.Text = chiffre2b
                        calculss.chiffre2.Text = chiffre1h
                    Else
                        calculss.chiffre1.Text = chiffre1h
                        calculss.chiffre2.Text = chiffre2b
                    End If
                    calculss.signe1.Text = ":"
                End If
                ' Row two reuses the shared chiffre3d field, filled this time by the path-3
                ' left-neighbour search.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculss.chiffre3.Text = chiffre3d
                        calculss.chiffre4.Text = chiffre1g
                        calculss.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = ":"
                    End If
                End If
                ' Row three here uses the right-hand neighbour rather than a piece above, since
                ' the piece above is already the anchor.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculss.chiffre5.Text = chiffre4g
                        calculss.chiffre6.Text = chiffre1d
                        calculss.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculss.chiffre5.Text = chiffre4g
                            calculss.chiffre6.Text = chiffre1d
                        Else
                            calculss.chiffre5.Text = chiffre1d
                            calculss.chiffre6.Text = chiffre4g
                        End If
                        calculss.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculss.chiffre5.Text = chiffre4g
                            calculss.chiffre6.Text = chiffre1d
                        Else
                            calculss.chiffre5.Text = chiffre1d
                            calculss.chiffre6.Text = chiffre4g
                        End If
                        calculss.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculss.chiffre5.Text = chiffre4g
                            calculss.chiffre6.Text = chiffre1d
                        Else
                            calculss.chiffre5.Text = chiffre1d
                            calculss.chiffre6.Text = chiffre4g
                        End If
                        calculss.signe3.Text = ":"
                    End If
                End If

                ' Blanking of empty rows uses the path-3 flags trd3 and trh3.
                If trd3 = 0 Then
                    calculss.chiffre3.Text = "/"
                    calculss.chiffre4.Text = "/"
                    calculss.resultat2.Text = "/"
                    calculss.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculss.chiffre5.Text = "/"
                    calculss.chiffre6.Text = "/"
                    calculss.resultat3.Text = "/"
                    calculss.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculss.total.Text = "/"
                    calculss.total.Enabled = False
                End If
                ' Prefixes are applied only to rows that matched, with row one always present.
                If chiffremultiple = 1 Then
                    calculss.m1.Text = nombrechiffre & " x"
                    calculss.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculss.m3.Text = nombrechiffre & " x"
                        calculss.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculss.m5.Text = nombrechiffre & " x"
                        calculss.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No path found an anchor, so the piece goes back to triangle43_1's position; it stays
        ' enabled because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_6.Top = triangle43_1.Top
            triangle43_6.Left = triangle43_1.Left
        End If
        ' The placement count in compteur rises by one for each successful snap; drops undone by a
        ' colour or occupancy check exited earlier and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
