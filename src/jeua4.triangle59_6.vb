' Handles releasing triangle59_6 over Panel1, where disabled triangles count as already placed.
' The piece is tried next to a placed odd-suffix triangle, first on its right, then on its left,
' then below it. The first fit within ±10 px snaps the piece and disables it, and further
' neighbours are then looked for at exact 30 px and 53 px offsets. Each touching side must carry
' an accepted colour code, read through couleur_triangle and chiffrage via the shared fields
' couleur1, couleur, chiffre and chiffred/chiffreg/chiffreb. A mismatch, or an overlap with a
' placed even-suffix triangle, sends the piece back to triangle59_1's position; a success opens a
' calculseul exercise and bumps compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release of the piece. Every exit path other than button 2 leaves
    ''' triangle59_6 either snapped and disabled next to a neighbour, or moved back onto
    ''' triangle59_1's Top/Left.
    ''' </summary>
    Private Sub triangle59_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_6.MouseUpEvent
        ' Button 2 swaps this piece for triangle59_1. The rest of the handler does not run
        ' afterwards, with triangle59_6 now hidden.
        If e.button = 2 Then
            triangle59_6.Visible = False
            triangle59_1.Visible = True
            ' Bringing triangle59_1 to the front keeps it above the other panel controls once it
            ' replaces this piece.
            triangle59_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button besides 2 still runs the
        ' placement logic below but leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False
        ' All nine contact flags start at 0 on each release, so contacts found on an earlier drop
        ' never leak into this one. The trg flags say which of the three attempts snapped the
        ' piece. The trd and trh flags say which extra neighbours were found for that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own values for its g, d and h sides. Each is paired with the
        ' neighbour value on the opposite side: chiffre1g with a left neighbour's d value,
        ' chiffre1d with a right neighbour's g value, and chiffre1h with a b value.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 3
        'triangle à droite du triangle 59 = triangle 0c
        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are looked up as candidate anchors here, so
            ' triangle59_6 itself can never match. Each of the 61×3 generated names is compared
            ' against every control in Panel1.
            For b = 1 To 5 Step 2
                ' Builds the name to look up, e.g. a=12 and b=3 give "triangle12_3".
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must already be placed (disabled). The piece must also be
                        ' higher than one triangle1_1 height above socle1: with socle1.Top 400 and
                        ' a height of 50, triangle59_6.Top must be under 350.
                        If ctrl.Enabled = False And triangle59_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the 8 letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". couleur_triangle runs for every
                            ' placed candidate, before the position test, and couleur is read
                            ' right after it for that same candidate.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Tests whether this piece lies about 30 px to the right of the
                            ' candidate, within ±10 px on both axes. Example: candidate at Top
                            ' 100, Left 200 and piece at Top 106, Left 222 gives differences 6 and
                            ' -8, so it matches. Left 218 would give -12 and fail.
                            If ((triangle59_6.Top - ctrl.Top <= 10) And (triangle59_6.Top - ctrl.Top >= -10) And (triangle59_6.Left - (ctrl.Left + 30) <= 10) And (triangle59_6.Left - (ctrl.Left + 30) >= -10)) Then
                                ' The candidate's d side accepts colour codes 1 to 4. Any other
                                ' code aborts the whole drop.
                                If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                    ' chiffre uses the same "coul…d" key as couleur1. The code
                                    ' reads chiffred afterwards as the candidate's d-side value.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps the piece exactly 30 px to the right of the anchor, on
                                    ' the same Top. The exact-offset neighbour tests further down
                                    ' depend on this alignment.
                                    triangle59_6.Top = ctrl.Top
                                    triangle59_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Scanning still
                                    ' continues, so a later anchor within tolerance of the snapped
                                    ' position overwrites chiffre2d and the snap. A later anchor
                                    ' with a rejected colour sends the piece back instead.
                                    triangle59_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected colour the piece returns to triangle59_1's
                                    ' position and nothing further is checked or counted.
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'triangle à gauche du triangle 59 = triangle 0c
        If trg1 = 1 Then
            ' Runs only after a right-side snap. It looks for a placed odd-suffix triangle exactly
            ' 30 px further right on the same Top, which meets this piece's d side.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only placed pieces count, and the colour lookup uses their g side.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality, not a tolerance: the neighbour must sit
                                ' precisely on the 30 px grid relative to the snapped piece.
                                If ((triangle59_6.Left + 30) = ctrl2.Left) And (triangle59_6.Top = ctrl2.Top) Then
                                    ' A right neighbour's g side accepts only codes 2 and 4.
                                    If (couleur = 2) Or (couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is the right neighbour's g value. The
                                        ' calculseul form pairs it with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap as well, re-enabling the
                                        ' piece so it is no longer treated as placed.
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        triangle59_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'triangle en haut du triangle 59 = triangle 10c
        If trg1 = 1 Then
            ' Same check for a placed odd-suffix triangle directly above: same Left and exactly 53
            ' px higher Top, using its b side.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: piece snapped at Top 100 and Left 230 matches a
                                ' neighbour at Top 47 and Left 230.
                                If ((triangle59_6.Top - 53) = ctrl3.Top) And (triangle59_6.Left = ctrl3.Left) Then
                                    ' The b side accepts only codes 3 and 4.
                                    If (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is the upper neighbour's b value. It is shown
                                        ' against chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Sends the piece back and re-enables it, cancelling the
                                        ' earlier snap.
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        triangle59_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'triangle 0c en haut du triangle 59
        For h = 1 To 61
            ' Overlap check on even suffixes 2, 4 and 6 only. It runs after snapping, so it sees
            ' the final position, and it runs even when no snap happened.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece, since triangle59_6 has an even
                            ' suffix. Any other placed even-suffix triangle at exactly the same
                            ' Top and Left means the spot is taken.
                            If (triangle59_6.Top = ctrl4.Top) And (triangle59_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle59_6") Then
                                ' The piece is re-enabled and moved back. Exiting here skips the
                                ' exercise form and the counter.
                                triangle59_6.Enabled = True
                                triangle59_6.Top = triangle59_1.Top
                                triangle59_6.Left = triangle59_1.Left
                                triangle59_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul form per successful drop. It is shown before its fields are filled, and
        ' the fields are set afterwards through its public controls.
        If (trg1 = 1) Then
            Dim ca As New calculseul()
            ca.Show()
            ' operation selects the exercise: 1 is +, 2 is -, 3 is x, 4 is :. Any other value
            ' leaves chiffre1, chiffre2 and signe1 as the form created them.
            If operation = 1 Then
                ca.chiffre1.Text = chiffre2d
                ca.chiffre2.Text = chiffre1g
                ca.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d 7 and chiffre1g 1,
                ' the form shows 7 - 1. On equal values the else branch shows chiffre1g first,
                ' which gives the same numbers.
                If chiffre2d > chiffre1g Then
                    ca.chiffre1.Text = chiffre2d
                    ca.chiffre2.Text = chiffre1g
                Else
                    ca.chiffre1.Text = chiffre1g
                    ca.chiffre2.Text = chiffre2d
                End If
                ca.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the timer, so the operand order differs between
                ' drops.
                Randomize()
                ' Rnd returns a value in [0,1), so Int(2*Rnd()+1) is 1 or 2. Example: 0.7 gives
                ' Int(2.4) = 2, which puts chiffre1g first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    ca.chiffre1.Text = chiffre2d
                    ca.chiffre2.Text = chiffre1g
                Else
                    ca.chiffre1.Text = chiffre1g
                    ca.chiffre2.Text = chiffre2d
                End If
                ca.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    ca.chiffre1.Text = chiffre2d
                    ca.chiffre2.Text = chiffre1g
                Else
                    ca.chiffre1.Text = chiffre1g
                    ca.chiffre2.Text = chiffre2d
                End If
                ca.signe1.Text = ":"
            End If
            ' The second row is filled only when a right neighbour was found. It pairs that
            ' neighbour's g value with this piece's d value.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' chiffre3g goes first for addition; the other operations follow the same
                    ' ordering rules as the first row.
                    ca.chiffre3.Text = chiffre3g
                    ca.chiffre4.Text = chiffre1d
                    ca.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first. Example: chiffre3g 4 against chiffre1d 9 shows 9 - 4.
                    If chiffre3g > chiffre1d Then
                        ca.chiffre3.Text = chiffre3g
                        ca.chiffre4.Text = chiffre1d
                    Else
                        ca.chiffre3.Text = chiffre1d
                        ca.chiffre4.Text = chiffre3g
                    End If
                    ca.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ca.chiffre3.Text = chiffre3g
                        ca.chiffre4.Text = chiffre1d
                    Else
                        ca.chiffre3.Text = chiffre1d
                        ca.chiffre4.Text = chiffre3g
                    End If
                    ca.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        ca.chiffre3.Text = chiffre3g
                        ca.chiffre4.Text = chiffre1d
                    Else
                        ca.chiffre3.Text = chiffre1d
                        ca.chiffre4.Text = chiffre3g
                    End If
                    ca.signe2.Text = ":"
                End If
            End If
            ' The third row uses the upper neighbour's b value against this piece's h value, under
            ' the same per-operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    ' For addition, chiffre4b is shown before chiffre1h.
                    ca.chiffre5.Text = chiffre4b
                    ca.chiffre6.Text = chiffre1h
                    ca.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        ca.chiffre5.Text = chiffre4b
                        ca.chiffre6.Text = chiffre1h
                    Else
                        ca.chiffre5.Text = chiffre1h
                        ca.chiffre6.Text = chiffre4b
                    End If
                    ca.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ca.chiffre5.Text = chiffre4b
                        ca.chiffre6.Text = chiffre1h
                    Else
                        ca.chiffre5.Text = chiffre1h
                        ca.chiffre6.Text = chiffre4b
                    End If
                    ca.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        ca.chiffre5.Text = chiffre4b
                        ca.chiffre6.Text = chiffre1h
                    Else
                        ca.chiffre5.Text = chiffre1h
                        ca.chiffre6.Text = chiffre4b
                    End If
                    ca.signe3.Text = ":"
                End If
            End If
            ' A missing right neighbour blanks row 2 with "/" and disables its answer box, so only
            ' filled rows can be answered.
            If trd1 = 0 Then
                ca.chiffre3.Text = "/"
                ca.chiffre4.Text = "/"
                ca.resultat2.Text = "/"
                ca.resultat2.Enabled = False
            End If
            ' The same blanking for row 3 when no upper neighbour was found.
            If trh1 = 0 Then
                ca.chiffre5.Text = "/"
                ca.chiffre6.Text = "/"
                ca.resultat3.Text = "/"
                ca.resultat3.Enabled = False
            End If
            ' With only the first row filled, the total box is blanked and disabled as well.
            If (trd1 = 0) And (trh1 = 0) Then
                ca.total.Text = "/"
                ca.total.Enabled = False
            End If
            'lettre m1 m2
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
                ' followed by " x". Rows 2 and 3 get them only if their neighbour exists.
                ca.m1.Text = nombrechiffre & " x"
                ca.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    ca.m3.Text = nombrechiffre & " x"
                    ca.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    ca.m5.Text = nombrechiffre & " x"
                    ca.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when no right-side snap happened: the piece is tried on the
        ' left of a placed odd-suffix anchor.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same placed-anchor and height-above-socle1 preconditions as the
                            ' first attempt.
                            If ctrl.Enabled = False And triangle59_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g side is read, since the piece sits to its
                                ' left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Tests whether the piece lies about 30 px left of the anchor,
                                ' within ±10 px. Example: anchor at Left 200 and piece at Left 165
                                ' gives 165 - 170 = -5, so it matches.
                                If ((triangle59_6.Top - ctrl.Top <= 10) And (triangle59_6.Top - ctrl.Top >= -10) And (triangle59_6.Left - (ctrl.Left - 30) <= 10) And (triangle59_6.Left - (ctrl.Left - 30) >= -10)) Then
                                    ' The anchor's g side accepts only codes 2 and 4, the same set
                                    ' as the right-neighbour check in the first attempt.
                                    If (couleur = 2) Or (couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's g value. It is later paired
                                        ' with this piece's d value.
                                        chiffre2g = chiffreg
                                        triangle59_6.Top = ctrl.Top
                                        ' Snaps exactly 30 px left of the anchor and marks the
                                        ' piece placed. As before, later matches in the scan can
                                        ' overwrite it.
                                        triangle59_6.Left = ctrl.Left - 30
                                        triangle59_6.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the piece was placed by a left-side
                                        ' snap.
                                        gauche = 1
                                    Else
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'triangle à gauche du triangle 59 = triangle 0c
            If trg2 = 1 Then
                ' After a left snap, looks for a placed triangle exactly 30 px further left, whose
                ' d side meets this piece's g side.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The d side of a left neighbour is read, accepting codes 1 to
                                    ' 4.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Exact grid equality is required, just as in the first
                                    ' attempt's neighbour checks.
                                    If ((triangle59_6.Left - 30) = ctrl2.Left) And (triangle59_6.Top = ctrl2.Top) Then
                                        If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d is later shown against chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle en haut du triangle 59 = triangle 10c
            If trg2 = 1 Then
                ' Same upper-neighbour check as in the first attempt: same Left and 53 px higher,
                ' b side, codes 3 or 4.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If ((triangle59_6.Top - 53) = ctrl3.Top) And (triangle59_6.Left = ctrl3.Left) Then
                                        If (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            ' chiffre4b is shared with the first attempt, but only
                                            ' one attempt can reach its form, so it is not mixed
                                            ' up.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle 0c en haut du triangle 59
            For h = 1 To 61
                ' Repeats the even-suffix overlap check for the left-snapped position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' A placed even-suffix triangle at the identical spot cancels the
                                ' drop.
                                If (triangle59_6.Top = ctrl4.Top) And (triangle59_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle59_6") Then
                                    triangle59_6.Enabled = True
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    triangle59_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the exercise for a left snap. Row 1 pairs the anchor's g value with this
            ' piece's d value, the reverse of the first attempt.
            If (trg2 = 1) Then
                Dim cb As New calculseul()
                cb.Show()
                If operation = 1 Then
                    ' For addition the anchor value goes first; subtraction and division put the
                    ' larger value first.
                    cb.chiffre1.Text = chiffre2g
                    cb.chiffre2.Text = chiffre1d
                    cb.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 2 against chiffre1d 9 shows 9 - 2.
                    If chiffre2g > chiffre1d Then
                        cb.chiffre1.Text = chiffre2g
                        cb.chiffre2.Text = chiffre1d
                    Else
                        cb.chiffre1.Text = chiffre1d
                        cb.chiffre2.Text = chiffre2g
                    End If
                    cb.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cb.chiffre1.Text = chiffre2g
                        cb.chiffre2.Text = chiffre1d
                    Else
                        cb.chiffre1.Text = chiffre1d
                        cb.chiffre2.Text = chiffre2g
                    End If
                    cb.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cb.chiffre1.Text = chiffre2g
                        cb.chiffre2.Text = chiffre1d
                    Else
                        cb.chiffre1.Text = chiffre1d
                        cb.chiffre2.Text = chiffre2g
                    End If
                    cb.signe1.Text = ":"
                End If
                ' Row 2 is filled only when a left neighbour was found, pairing its d value with
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' Same operation table as row 1, using chiffre3d and chiffre1g.
                        cb.chiffre3.Text = chiffre3d
                        cb.chiffre4.Text = chiffre1g
                        cb.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cb.chiffre3.Text = chiffre3d
                            cb.chiffre4.Text = chiffre1g
                        Else
                            cb.chiffre3.Text = chiffre1g
                            cb.chiffre4.Text = chiffre3d
                        End If
                        cb.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cb.chiffre3.Text = chiffre3d
                            cb.chiffre4.Text = chiffre1g
                        Else
                            cb.chiffre3.Text = chiffre1g
                            cb.chiffre4.Text = chiffre3d
                        End If
                        cb.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cb.chiffre3.Text = chiffre3d
                            cb.chiffre4.Text = chiffre1g
                        Else
                            cb.chiffre3.Text = chiffre1g
                            cb.chiffre4.Text = chiffre3d
                        End If
                        cb.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when an upper neighbour was found, pairing its b value with
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        cb.chiffre5.Text = chiffre4b
                        cb.chiffre6.Text = chiffre1h
                        cb.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cb.chiffre5.Text = chiffre4b
                            cb.chiffre6.Text = chiffre1h
                        Else
                            cb.chiffre5.Text = chiffre1h
                            cb.chiffre6.Text = chiffre4b
                        End If
                        cb.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cb.chiffre5.Text = chiffre4b
                            cb.chiffre6.Text = chiffre1h
                        Else
                            cb.chiffre5.Text = chiffre1h
                            cb.chiffre6.Text = chiffre4b
                        End If
                        cb.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            cb.chiffre5.Text = chiffre4b
                            cb.chiffre6.Text = chiffre1h
                        Else
                            cb.chiffre5.Text = chiffre1h
                            cb.chiffre6.Text = chiffre4b
                        End If
                        cb.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and their answer boxes disabled, as for the
                ' first attempt.
                If trd2 = 0 Then
                    cb.chiffre3.Text = "/"
                    cb.chiffre4.Text = "/"
                    cb.resultat2.Text = "/"
                    cb.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cb.chiffre5.Text = "/"
                    cb.chiffre6.Text = "/"
                    cb.resultat3.Text = "/"
                    cb.resultat3.Enabled = False
                End If
                If (trd2 = 0) And (trh2 = 0) Then
                    cb.total.Text = "/"
                    cb.total.Enabled = False
                End If
                'lettre m1 m2
                If chiffremultiple = 1 Then
                    ' The optional multiplier labels follow the same rule: rows 2 and 3 only when
                    ' filled.
                    cb.m1.Text = nombrechiffre & " x"
                    cb.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cb.m3.Text = nombrechiffre & " x"
                        cb.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cb.m5.Text = nombrechiffre & " x"
                        cb.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side snap worked: the piece is tried directly
        ' below a placed odd-suffix anchor.
        If (trg1 = 0) And (trg2 = 0) Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same preconditions: the anchor must be placed and the piece must be
                            ' above socle1 by one triangle1_1 height.
                            If ctrl.Enabled = False And triangle59_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b side is read, since the piece sits under it.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Tests whether the piece is about 53 px below the anchor and on
                                ' the same Left, each within ±10 px. Example: anchor Top 100 and
                                ' piece Top 160 gives 160 - 100 - 53 = 7, so it matches.
                                If ((triangle59_6.Top - ctrl.Top - 53 <= 10) And (triangle59_6.Top - ctrl.Top - 53 >= -10) And (triangle59_6.Left - ctrl.Left <= 10) And (triangle59_6.Left - ctrl.Left >= -10)) Then
                                    ' The b side accepts only codes 3 and 4.
                                    If (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps exactly 53 px below the anchor and aligns Left, so
                                        ' the later exact-offset tests line up.
                                        triangle59_6.Top = ctrl.Top + 53
                                        triangle59_6.Left = ctrl.Left
                                        triangle59_6.Enabled = False
                                        ' trg3 marks the below-anchor placement. The trd3 and trh3
                                        ' flags below then mean left and right neighbours, not an
                                        ' upper one.
                                        trg3 = 1
                                    Else
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'triangle à gauche du triangle 59 = triangle 0c
            If (trg3 = 1) Then
                ' After a below snap, looks for a placed triangle exactly 30 px to the left, using
                ' its d side and accepting codes 1 to 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' chiffred from this lookup becomes chiffre3d, shown against
                                    ' chiffre1g.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The neighbour must match the snapped Top and be exactly 30
                                    ' px left of it.
                                    If ((triangle59_6.Left - 30 = ctrl2.Left) And (triangle59_6.Top = ctrl2.Top)) Then
                                        If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed triangle exactly 30 px to the right, whose g side meets this
            ' piece's d side.
            If (trg3 = 1) Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' The right neighbour's g side is read here.
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Exact match: Left is 30 px greater and Top is equal.
                                    If ((triangle59_6.Left + 30 = ctrl3.Left) And (triangle59_6.Top = ctrl3.Top)) Then
                                        ' A g side accepts only codes 2 and 4. A mismatch undoes
                                        ' the snap and re-enables the piece.
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' chiffre4g holds the right neighbour's g value and is
                                            ' paired with chiffre1d in row 3.
                                            chiffre4g = chiffreg
                                            ' trh3 here stands for the right neighbour, so row 3
                                            ' of this form differs from the first two attempts.
                                            trh3 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle 0c en haut du triangle 59
            For h = 1 To 61
                ' Final even-suffix overlap check, now against the below-snapped position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Any other placed even-suffix triangle at the identical spot
                                ' cancels the drop.
                                If (triangle59_6.Top = ctrl4.Top) And (triangle59_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle59_6") Then
                                    triangle59_6.Enabled = True
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    triangle59_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the exercise for a below snap. Row 1 pairs the anchor's b value with this
            ' piece's h value.
            If (trg3 = 1) Then
                Dim cc As New calculseul()
                cc.Show()
                If operation = 1 Then
                    ' Addition shows the anchor value first; subtraction and division put the
                    ' larger value first; multiplication orders them at random.
                    cc.chiffre1.Text = chiffre2b
                    cc.chiffre2.Text = chiffre1h
                    cc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        cc.chiffre1.Text = chiffre2b
                        cc.chiffre2.Text = chiffre1h
                    Else
                        cc.chiffre1.Text = chiffre1h
                        cc.chiffre2.Text = chiffre2b
                    End If
                    cc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cc.chiffre1.Text = chiffre2b
                        cc.chiffre2.Text = chiffre1h
                    Else
                        cc.chiffre1.Text = chiffre1h
                        cc.chiffre2.Text = chiffre2b
                    End If
                    cc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cc.chiffre1.Text = chiffre2b
                        cc.chiffre2.Text = chiffre1h
                    Else
                        cc.chiffre1.Text = chiffre1h
                        cc.chiffre2.Text = chiffre2b
                    End If
                    cc.signe1.Text = ":"
                End If
                ' Row 2 uses the left neighbour's d value against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cc.chiffre3.Text = chiffre3d
                        cc.chiffre4.Text = chiffre1g
                        cc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cc.chiffre3.Text = chiffre3d
                            cc.chiffre4.Text = chiffre1g
                        Else
                            cc.chiffre3.Text = chiffre1g
                            cc.chiffre4.Text = chiffre3d
                        End If
                        cc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cc.chiffre3.Text = chiffre3d
                            cc.chiffre4.Text = chiffre1g
                        Else
                            cc.chiffre3.Text = chiffre1g
                            cc.chiffre4.Text = chiffre3d
                        End If
                        cc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cc.chiffre3.Text = chiffre3d
                            cc.chiffre4.Text = chiffre1g
                        Else
                            cc.chiffre3.Text = chiffre1g
                            cc.chiffre4.Text = chiffre3d
                        End If
                        cc.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the right neighbour's g value against chiffre1d, the pairing specific
                ' to this attempt.
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' For addition, chiffre4g is shown before chiffre1d.
                        cc.chiffre5.Text = chiffre4g
                        cc.chiffre6.Text = chiffre1d
                        cc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cc.chiffre5.Text = chiffre4g
                            cc.chiffre6.Text = chiffre1d
                        Else
                            cc.chiffre5.Text = chiffre1d
                            cc.chiffre6.Text = chiffre4g
                        End If
                        cc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cc.chiffre5.Text = chiffre4g
                            cc.chiffre6.Text = chiffre1d
                        Else
                            cc.chiffre5.Text = chiffre1d
                            cc.chiffre6.Text = chiffre4g
                        End If
                        cc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            cc.chiffre5.Text = chiffre4g
                            cc.chiffre6.Text = chiffre1d
                        Else
                            cc.chiffre5.Text = chiffre1d
                            cc.chiffre6.Text = chiffre4g
                        End If
                        cc.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours blank their rows and disable the answer boxes.
                If trd3 = 0 Then
                    cc.chiffre3.Text = "/"
                    cc.chiffre4.Text = "/"
                    cc.resultat2.Text = "/"
                    cc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cc.chiffre5.Text = "/"
                    cc.chiffre6.Text = "/"
                    cc.resultat3.Text = "/"
                    cc.resultat3.Enabled = False
                End If
                ' With neither neighbour present, the total box is blanked and disabled.
                If (trd3 = 0) And (trh3 = 0) Then
                    cc.total.Text = "/"
                    cc.total.Enabled = False
                End If
                'lettre m1 m2
                If chiffremultiple = 1 Then
                    ' Multiplier labels are applied only to rows that were filled.
                    cc.m1.Text = nombrechiffre & " x"
                    cc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cc.m3.Text = nombrechiffre & " x"
                        cc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cc.m5.Text = nombrechiffre & " x"
                        cc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, because nothing was close enough or the height precondition failed,
        ' so the piece returns to triangle59_1's position.
        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
            triangle59_6.Top = triangle59_1.Top
            triangle59_6.Left = triangle59_1.Left
        End If
        ' Exactly one trg flag can be 1, since the second and third attempts run only when the
        ' earlier ones failed. A successful drop therefore adds one.
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
            ' The running count is shown in the compteur control after each successful placement.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
