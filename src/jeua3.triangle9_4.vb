' Handles the mouse release on the draggable piece triangle9_4 inside Panel1. It tries to snap the
' piece next to a piece that is already placed, checks that the touching edge codes match, and on
' success opens a calculseul form with one arithmetic exercise for each touching edge. Three
' placement attempts run in a fixed order: to the right of an anchor, to its left, then below it.
' Each later attempt runs only when the earlier ones found no anchor. Form-level fields carry the
' state between steps: the tr* flags record which neighbours were found, the chiffre* fields hold
' digits read by chiffrage, and couleur is read right after couleur_triangle runs. A mismatch or
' an overlap sends the piece back to triangle9_1's position and ends the handler, and a successful
' snap raises the visible counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle9_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_4.MouseUpEvent
        ' Button 2 hides this piece and shows triangle9_5 in its place. The placement logic below
        ' does not run.
        If e.button = 2 Then
            triangle9_4.Visible = False
            triangle9_5.Visible = True
            triangle9_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag. Any button other than 1 or 2 skips this line but
        ' still runs the whole placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared here, so they keep their values between calls. Clearing
        ' them first stops a previous drop from adding rows or raising the counter for this one.
        ' The g flags mark an anchor found by attempt 1, 2 or 3. The d and h flags mark the second
        ' and third neighbour found in that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge digits: 9 on the g edge, 4 on the d edge and 5 on the h
        ' edge. They become the second operand of each exercise row. Which digit is used depends
        ' on which edge touches the neighbour.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 5
        ' The loops try 61 × 3 = 183 candidate names, triangleN_1, triangleN_3 and triangleN_5.
        ' For each name they search Panel1 for a control with that name. Only odd suffixes can act
        ' as an anchor in this pass. The search does not stop after a match, so a later anchor is
        ' tested against the position the piece has already snapped to.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece that is already placed; this
                        ' handler disables triangle9_4 in the same way when it snaps. Snapping is
                        ' only tried while the piece's top is above socle1.Top minus one triangle
                        ' height.
                        If ctrl.Enabled = False And triangle9_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starts at character 9, right after the 8 letters of "triangle",
                            ' so it keeps the "N_M" suffix. For example, triangle12_3 gives
                            ' couleur1 = "coul12_3d", the key for that piece's d edge. couleur is
                            ' read only after couleur_triangle has run with this key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target spot is 30 px to the right of the anchor, with the same
                            ' Top, and the drop may miss it by up to 10 px on each axis. For
                            ' example, with the anchor at Top 105 and Left 200 the target Left is
                            ' 230. A drop at (112, 238) misses by 7 and 8, so the piece snaps to
                            ' (105, 230).
                            If triangle9_4.Top - ctrl.Top <= 10 And triangle9_4.Top - ctrl.Top >= -10 And triangle9_4.Left - (ctrl.Left + 30) <= 10 And triangle9_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Code 4 is accepted on every edge in this handler, together with
                                ' one edge-specific code: 3 for d, 2 for g and 1 for b. Any other
                                ' code rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is called with the same "coul…d" key, and its
                                    ' result is read from chiffred. That value is the anchor's
                                    ' digit for the first exercise row.
                                    chiffre2d = chiffred
                                    triangle9_4.Top = ctrl.Top
                                    triangle9_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The neighbour scans
                                    ' and the overlap scan test other pieces in exactly this way.
                                    triangle9_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to the position of
                                    ' triangle9_1 and the handler ends before any exercise form or
                                    ' counter update.
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The piece now sits exactly on the grid, so the neighbour checks use exact equality
        ' instead of the ±10 px tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A piece 30 px to the right at the same Top touches this piece's
                                ' d edge, so its g edge code is checked. The digit read here goes
                                ' into row 2 paired with chiffre1d (4).
                                If triangle9_4.Left + 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejected neighbour undoes the snap. The piece moves
                                        ' back to triangle9_1's position and is enabled again, so
                                        ' it can be dragged once more. The counter is not raised.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        triangle9_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A piece whose Top is exactly 53 px smaller, at the same Left,
                                ' sits directly above. Its b edge code must be 1 or 4, and its
                                ' digit goes into row 3 paired with chiffre1h (5).
                                If triangle9_4.Top - 53 = ctrl3.Top And triangle9_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        triangle9_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs even if nothing snapped. It looks at placed pieces with even
        ' suffixes 2, 4 and 6, the family this piece belongs to. Another placed piece at exactly
        ' the same Top and Left means the spot is taken, so the piece is sent back. The name test
        ' excludes the piece itself, which is now disabled at that spot.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And ctrl4.Name <> "triangle9_4" Then
                                triangle9_4.Enabled = True
                                triangle9_4.Top = triangle9_1.Top
                                triangle9_4.Left = triangle9_1.Left
                                triangle9_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise form is created only after all neighbour and overlap checks have passed.
        ' Row 1 is always filled for the anchor; rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the exercise type: 1 is addition, 2 subtraction, 3 multiplication
            ' and 4 division. Any other value leaves the operands and sign empty.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that the > comparison ranks higher is placed first.
                ' For example, chiffre2d = 3 and chiffre1g = 9 give "9 - 3" rather than "3 - 9".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks one of the two operand orders at random; the product is the
                ' same either way.
                Randomize()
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
                ' Division follows the same ordering as subtraction, so the operand ranked higher
                ' is the dividend. For example, 8 and 2 become "8 : 2".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 exists only when a right-hand neighbour was accepted. Its digit chiffre3g is
            ' paired with this piece's d digit, 4, and uses the same operand-ordering rules as row
            ' 1.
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
            ' Row 3 exists only when a neighbour above was accepted. Its digit chiffre4b is paired
            ' with this piece's h digit, 5.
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
            ' Rows with no neighbour show "/" and have their result box disabled, so only the
            ' exercises that exist can be answered.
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
            ' The total box is disabled only when rows 2 and 3 are both absent, leaving a single
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of each filled row gets the prefix
            ' nombrechiffre followed by " x". Labels for absent rows are left unchanged.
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
        ' Second attempt, run only when no anchor accepted the piece on its right: now the piece
        ' is tried on the left side of an odd-suffixed anchor.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 px to the left of the anchor, with the
                                ' same ±10 px tolerance. The anchor's g edge touches this piece,
                                ' so its "g" key is used, and its digit is later paired with
                                ' chiffre1d (4).
                                If triangle9_4.Top - ctrl.Top <= 10 And triangle9_4.Top - ctrl.Top >= -10 And triangle9_4.Left - (ctrl.Left - 30) <= 10 And triangle9_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_4.Top = ctrl.Top
                                        triangle9_4.Left = ctrl.Left - 30
                                        triangle9_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not read in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Here a neighbour whose Left is exactly 30 px smaller sits to
                                    ' the left. Its d edge code must be 3 or 4, and its digit goes
                                    ' into row 2 paired with chiffre1g (9).
                                    If triangle9_4.Left - 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The check above the piece is the same as in the first
                                    ' attempt. chiffre4b is shared with that attempt, which is
                                    ' harmless because only one attempt can reach its form.
                                    If triangle9_4.Top - 53 = ctrl3.Top And triangle9_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap rule as the first attempt, re-checked at the position set
            ' by this attempt before the form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And ctrl4.Name <> "triangle9_4" Then
                                    triangle9_4.Enabled = True
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    triangle9_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second form mirrors the first, but the pairs swap sides. Row 1 pairs the
            ' anchor's g digit with this piece's d digit (4), and row 2 pairs the left neighbour's
            ' d digit with this piece's g digit (9).
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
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
                ' Row 2 here holds the left neighbour. It is filled only if trd2 was set by the
                ' exact-position scan above.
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
                ' Row 3 pairs the digit of the piece above with this piece's h digit, 5, in the
                ' same way as the first form.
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
                ' The placeholder and disabling rules are the same as for the first form, driven
                ' by trd2 and trh2.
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
                ' The multiplier prefix is applied only to rows that actually hold operands.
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
        ' Third attempt, run only when neither side placement found an anchor: the piece is tried
        ' directly below an odd-suffixed anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 px below the anchor at the same Left, again
                                ' within ±10 px. For example, an anchor at Top 100 and a drop at
                                ' Top 160 give 160 - 100 - 53 = 7, which is in range, so the piece
                                ' snaps to Top 153.
                                If triangle9_4.Top - ctrl.Top - 53 <= 10 And triangle9_4.Top - ctrl.Top - 53 >= -10 And triangle9_4.Left - ctrl.Left <= 10 And triangle9_4.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b edge touches this piece, so its code must be
                                    ' 1 or 4. The digit read here is later paired with chiffre1h
                                    ' (5).
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle9_4.Top = ctrl.Top + 53
                                        triangle9_4.Left = ctrl.Left
                                        triangle9_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' In this attempt row 2 holds a neighbour exactly 30 px to the
                                    ' left, checked on its d edge (3 or 4), and its digit pairs
                                    ' with chiffre1g (9).
                                    If triangle9_4.Left - 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Row 3 in this attempt is a right-hand neighbour instead of
                                    ' one above. Its g edge must be 2 or 4, and its digit, stored
                                    ' in chiffre4g, pairs with chiffre1d (4).
                                    If triangle9_4.Left + 30 = ctrl3.Left And triangle9_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap check again, at the below-anchor position, before the third form
            ' is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And ctrl4.Name <> "triangle9_4" Then
                                    triangle9_4.Enabled = True
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    triangle9_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The third form shows the anchor above with the h digit 5 in row 1, the left
            ' neighbour with 9 in row 2, and the right neighbour with 4 in row 3.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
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
                ' Row 2 uses chiffre3d from the left-neighbour scan of this attempt, with the same
                ' ordering rules for subtraction, division and random multiplication.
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
                ' Row 3 takes its digit from chiffre4g rather than chiffre4b, because in this
                ' attempt the third neighbour is on the right.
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
                ' Missing rows get "/" and a disabled result box, as in the other two forms.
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
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' Prefixes are applied only when chiffremultiple is 1, and only to the rows that
                ' were filled.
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
        ' If no attempt found an anchor, the piece returns to triangle9_1's position. Its Enabled
        ' state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_4.Top = triangle9_1.Top
            triangle9_4.Left = triangle9_1.Left
        End If
        ' The counter rises once per successful snap, whichever attempt accepted the piece, and
        ' its new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
