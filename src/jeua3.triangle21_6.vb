' Handles the release of a dragged triangle21_6 piece on Panel1: a right click swaps it for
' triangle21_1, and any other release tries to lock it against a placed odd-numbered piece. Up to
' three placements are tried in turn: to the right of a placed piece, to its left, then below it.
' Each placement is kept only when couleur_triangle reports a matching colour for the touching
' edge. After snapping, the other two edges are checked against neighbours at exact offsets, and
' chiffrage supplies each neighbour's edge number. A calculseul form then shows one operation per
' matched edge, a rejected drop sends the piece back to triangle21_1's position, and a success
' raises compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The piece's Top and Left at release are the drop position, and all matching below is done
    ''' against them. The handler returns early through Exit Sub on every rejection, so the counter
    ''' at the end only moves when no check failed. It talks to couleur_triangle and chiffrage only
    ''' through shared fields: it sets couleur1 or chiffre first, calls the routine, then reads
    ''' couleur or chiffred, chiffreg or chiffreb.
    ''' </summary>
    Private Sub triangle21_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_6.MouseUpEvent
        ' One calculseul form per placement attempt. At most one of the three is created in a
        ' single release, because each later attempt only runs when the earlier ones set no flag.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul
        ' The right button hides this piece and shows triangle21_1 in its place. The rest of the
        ' handler does not run for triangle21_6 afterwards.
        If e.button = 2 Then
            triangle21_6.Visible = False
            triangle21_1.Visible = True
            triangle21_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other non-right button, such as the middle
        ' one, still runs the whole placement logic below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Reset the match flags on every release. trg marks the first snap, and trd and trh mark
        ' the two extra edges, with suffix 1, 2 or 3 naming the attempt. Without this reset, flags
        ' from an earlier drop would open forms for neighbours that are no longer there.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece for its g, d and h edges. They are the second operand
        ' paired with each neighbour's number in the forms below: 5 for g, 2 for d, 7 for h.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1h = 7
        ' Scans every candidate name triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5,
        ' which is 183 names. For each name it walks all of Panel1's controls to find the one
        ' whose Name matches.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, because a piece is disabled once it is
                        ' locked in place. The drop is also only considered while this piece's Top
                        ' is above socle1's top by more than triangle1_1's height. A drop lower
                        ' than that skips this attempt and falls through to the next one.
                        If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle21_3 gives couleur1 = "coul21_3d", naming the d edge of that
                            ' piece. Names here are at most twelve characters, so a length of 12
                            ' always takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads couleur1 and leaves its answer in couleur, so
                            ' couleur1 must be set before each call. It is called for every
                            ' disabled candidate, even those out of range, but couleur is only
                            ' read after the distance test passes.
                            couleur_triangle()
                            ' The piece counts as dropped beside the candidate when it is within
                            ' 10 pixels of the spot 30 pixels right of it, on both axes. For
                            ' example, with a candidate at Top 100, Left 200 and this piece
                            ' released at Top 106, Left 223, the differences are 6 and -7. Both
                            ' are within range, so the piece snaps.
                            If triangle21_6.Top - ctrl.Top <= 10 And triangle21_6.Top - ctrl.Top >= -10 And triangle21_6.Left - (ctrl.Left + 30) <= 10 And triangle21_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' For the candidate's d edge, couleur 2 or 4 is a match. Any other
                                ' value rejects the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works like couleur_triangle: it reads chiffre and
                                    ' leaves the d-edge number in chiffred, so chiffre2d has to be
                                    ' copied right after the call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap to the exact offset (same Top, Left plus 30) so that
                                    ' the exact-equality neighbour tests below can match.
                                    triangle21_6.Top = ctrl.Top
                                    triangle21_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed. Later drags and other
                                    ' pieces' handlers then treat it as a fixed neighbour.
                                    triangle21_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle21_1's
                                    ' position and ends the handler. No flag is set, so no form
                                    ' opens and the counter is not touched.
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, look for a placed odd piece exactly 30 pixels to the right on the same
        ' row, whose g edge touches this piece's d edge. Exact equality works here because placed
        ' pieces all sit on snapped positions.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Ask for the candidate's g edge colour this time.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' No tolerance here: only a neighbour at exactly Left plus 30 and
                                ' the same Top counts.
                                If triangle21_6.Left + 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                    ' For a g edge, couleur 1 or 4 is a match.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 later selects the second operation row on the form.
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the placement. The piece
                                        ' returns to triangle21_1's spot and is enabled again, so
                                        ' it can be dragged once more.
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        triangle21_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a placed odd piece exactly 53 pixels higher at the same Left, whose b edge
        ' meets this piece's h edge.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with this piece snapped at Top 153, only a neighbour at
                                ' Top 100 and the same Left matches.
                                If triangle21_6.Top - 53 = ctrl3.Top And triangle21_6.Left = ctrl3.Left Then
                                    ' For a b edge, couleur 3 or 4 is a match.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same undo as for a right neighbour mismatch: return to
                                        ' triangle21_1's spot and re-enable.
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        triangle21_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Rejects a drop onto a spot already held by another placed even piece (suffix 2, 4 or 6);
        ' a piece never blocks itself. This runs even when the first attempt did not snap, so it
        ' also tests the raw drop position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Only an exact Top and Left match counts as overlap.
                            If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                ' The piece is re-enabled before it is moved back, so the earlier
                                ' Enabled = False from the snap is undone.
                                triangle21_6.Enabled = True
                                triangle21_6.Top = triangle21_1.Top
                                triangle21_6.Left = triangle21_1.Left
                                triangle21_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Build the exercise form only when the first placement held. Row 1 pairs the neighbour's
        ' d number with this piece's g number 5.
        If trg1 = 1 Then
            calculseul1 = New calculseul
            ' The form is shown first and its labels are filled afterwards.
            calculseul1.Show()
            ' Operation 1 is addition, kept in the fixed order neighbour number then own number.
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
                ' Multiplication randomises operand order. Randomize reseeds from the system timer
                ' on each call.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2. For
                ' example, Rnd 0.73 gives 2.46, then 2, which swaps the order.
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
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour matched. It pairs that neighbour's g
            ' number with this piece's d number 2.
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
            ' Row 3 is filled only when a neighbour above matched. It pairs that neighbour's b
            ' number with this piece's h number 7.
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
            ' Unused rows show "/" and their answer box is disabled, so only the matched edges can
            ' be answered.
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
            ' With no extra edge, only row 1 remains, so the total box is disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a "<nombrechiffre> x" label.
            ' Rows 2 and 3 get one only if they were filled.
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
        ' Second attempt, reached only when the first one did not snap: this piece sits 30 pixels
        ' to the left of a placed piece. Here the candidate's g edge touches this piece's d edge.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Test the candidate's g edge colour.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window as before, centred 30 pixels left of the
                                ' candidate. For example, a candidate at Left 200 accepts a
                                ' release Left from 160 to 180.
                                If triangle21_6.Top - ctrl.Top <= 10 And triangle21_6.Top - ctrl.Top >= -10 And triangle21_6.Left - (ctrl.Left - 30) <= 10 And triangle21_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' For a g edge, couleur 1 or 4 is a match.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The candidate's g number fills chiffre2g, and the piece
                                        ' snaps to Left minus 30.
                                        chiffre2g = chiffreg
                                        triangle21_6.Top = ctrl.Top
                                        triangle21_6.Left = ctrl.Left - 30
                                        triangle21_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt.
                                        gauche = 1
                                    Else
                                        ' A colour mismatch sends the piece back without
                                        ' re-enabling it, because it has not yet been disabled at
                                        ' this point.
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece snapped, a placed piece exactly 30 pixels further left offers its d
            ' edge to this piece's g edge.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_6.Left - 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                        ' For a d edge, couleur 2 or 4 is a match.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the piece and
                                            ' ends the handler.
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same upward check as the first attempt: the b edge of a piece 53 pixels higher
            ' against this piece's h edge.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle21_6.Top - 53 = ctrl3.Top And triangle21_6.Left = ctrl3.Left Then
                                        ' For a b edge, couleur 3 or 4 is a match.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the piece and
                                            ' ends the handler.
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated on the snapped position, which differs from the raw
            ' drop position tested earlier.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Only an exact Top and Left match with another placed even piece
                                ' counts as overlap.
                                If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                    triangle21_6.Enabled = True
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    triangle21_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second attempt. Row 1 pairs the g neighbour's number with this piece's
            ' d number 2, matching the edges that touch.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                ' Same operand ordering rules as the first form: fixed order for addition, larger
                ' first for subtraction and division, random for multiplication.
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
                ' Row 2 pairs the left-hand neighbour's d number with this piece's g number 5.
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
                ' Row 3 pairs the upper neighbour's b number with this piece's h number 7, as in
                ' the first form.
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
                ' Unused rows show "/" and their answer boxes are disabled, as in the first form.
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
                ' With no extra edge matched, the total box is disabled as well.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The "x" labels again follow which rows were filled.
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
        ' Third attempt, run only when neither side placement snapped: this piece sits 53 pixels
        ' below a placed piece, so that piece's b edge meets this piece's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Test the candidate's b edge colour.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate at the same
                                ' Left. For example, a candidate at Top 100, Left 200 accepts a
                                ' release at Top 145 to 163 and Left 190 to 210.
                                If triangle21_6.Top - ctrl.Top - 53 <= 10 And triangle21_6.Top - ctrl.Top - 53 >= -10 And triangle21_6.Left - ctrl.Left <= 10 And triangle21_6.Left - ctrl.Left >= -10 Then
                                    ' For a b edge, couleur 3 or 4 is a match.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snap to exactly 53 below the candidate so that the side
                                        ' tests can use exact equality.
                                        triangle21_6.Top = ctrl.Top + 53
                                        triangle21_6.Left = ctrl.Left
                                        triangle21_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch sends the piece back to triangle21_1's spot
                                        ' and ends the handler.
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a placed piece exactly 30 pixels left on the new row, whose d edge meets
            ' this piece's g edge.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_6.Left - 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                        ' For a d edge, couleur 2 or 4 is a match.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the piece and
                                            ' ends the handler.
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Look for a placed piece exactly 30 pixels right, whose g edge meets this piece's d
            ' edge. Its number goes to chiffre4g and sets trh3, so in this attempt row 3 holds a
            ' side edge, not the upper one.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_6.Left + 30 = ctrl3.Left And triangle21_6.Top = ctrl3.Top Then
                                        ' For a g edge, couleur 1 or 4 is a match.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the piece and
                                            ' ends the handler.
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test runs once more on the position snapped below the candidate.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Only an exact Top and Left match with another placed even piece
                                ' counts as overlap.
                                If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                    triangle21_6.Enabled = True
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    triangle21_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third attempt. Row 1 pairs the upper piece's b number with this piece's
            ' h number 7.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                ' Same operand ordering rules as the other forms for each of the four operations.
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's d number with this piece's g number 5.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Row 3 pairs the right neighbour's g number with this piece's d number 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Unused rows show "/" and their answer boxes are disabled, as in the other forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                ' With neither side edge matched, the total box is disabled too.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The "x" labels follow which rows were filled.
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
        ' No attempt snapped, either because no candidate was near or because the drop was too
        ' low, so the piece goes back to triangle21_1's spot. It was never disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_6.Top = triangle21_1.Top
            triangle21_6.Left = triangle21_1.Left
        End If
        ' A placement held and passed every check, so the placed-piece counter goes up by one and
        ' is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
