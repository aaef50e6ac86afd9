' Handles the mouse release of the triangle30_6 piece on Panel1 by trying to attach it to a piece
' that is already placed, which this code recognises as a disabled control. On success it opens a
' calculseul form filled with the pairs of numbers that meet along the touching edges. Three
' placements are tried in a fixed order: to the right of a placed piece, then to its left, then
' below it, and each is tried only when the earlier ones snapped nothing. The first snap of each
' placement allows a ±10 pixel tolerance, while the neighbour and overlap checks after it need
' exact coordinates. Edge colours come from couleur_triangle through the shared couleur1 and
' couleur fields, and edge numbers come from chiffrage through chiffre and chiffreg, chiffred or
' chiffreb. A colour mismatch or an overlap sends the piece back to triangle30_1's position and
' ends the handler, while a successful placement raises compteurtriangle by one.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Keeps all per-drop state in class fields rather than locals: trg1, trg2 and trg3 record
    ''' which placement snapped, and trd and trh record which extra neighbours matched. Every early
    ''' Exit Sub leaves the counter untouched and opens no form.
    ''' </summary>
    Private Sub triangle30_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_6.MouseUpEvent
        ' One form variable per placement mode. The modes exclude one another, because mode 2 runs
        ' only when trg1 is 0 and mode 3 only when trg1 and trg2 are both 0, so at most one form
        ' is created per release.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul

        ' A right-button release swaps this piece for triangle30_1 and brings that one to the
        ' front. The rest of the handler does not run afterwards.
        If e.button = 2 Then
            triangle30_6.Visible = False
            triangle30_1.Visible = True
            triangle30_1.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. Any other button except 2, such as a middle release,
        ' skips this step but still runs the whole placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are class fields, so they must be cleared on every call. Otherwise a
        ' previous drop's matches would pick the wrong mode, fill rows that no longer touch, or
        ' raise the counter again.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own numbers on its g, d and h edges are fixed for this piece. Each one
        ' becomes the partner operand for the number found on the neighbouring edge that touches
        ' it.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 1

        ' Mode 1 tries to put this piece just right of a placed piece. It builds the 183 names
        ' triangle1_1 to triangle61_5 with odd second indices and compares each one against every
        ' control in Panel1. A drop whose Top is not above socle1.Top minus one piece height snaps
        ' in no mode and ends up back at triangle30_1's position.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle30_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' "triangle" has eight characters, so Mid from position 9 returns the
                            ' rest of the name: "triangle12_3" gives "12_3" and couleur1 becomes
                            ' "coul12_3d". A length of 12 only means "up to the end".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The order matters: couleur1 is set first, couleur_triangle runs, and
                            ' couleur is read afterwards. The call is made for every disabled
                            ' candidate, even those far from this piece, but its result is used
                            ' only when the position test passes.
                            Call couleur_triangle()
                            ' Accepts a drop within 10 pixels of the spot 30 pixels right of the
                            ' placed piece. For example, with ctrl at Left 200, Top 100 and this
                            ' piece at Left 236, Top 95, the tests give 236-200-30 = 6 and 95-100
                            ' = -5, so it snaps to Left 230, Top 100.
                            If (triangle30_6.Top - ctrl.Top <= 10) And (triangle30_6.Top - ctrl.Top >= -10) And (triangle30_6.Left - ctrl.Left - 30 <= 10) And (triangle30_6.Left - ctrl.Left - 30 >= -10) Then
                                ' The placed piece's d edge must have colour 2 or 4. The other
                                ' edges accept 1 or 4 for g and 3 or 4 for b, so colour 4 matches
                                ' on any edge.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece on the exact 30 pixel offset. The
                                    ' neighbour and overlap checks below depend on this, because
                                    ' they compare coordinates with strict equality.
                                    triangle30_6.Top = ctrl.Top
                                    triangle30_6.Left = ctrl.Left + 30
                                    ' Disabling is what marks a piece as placed for these scans.
                                    ' It is also why the overlap checks below must exclude this
                                    ' piece by name.
                                    triangle30_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to where triangle30_1
                                    ' sits and stops. Enabled is not touched here because the
                                    ' piece has not been disabled in this branch.
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Looks for a second neighbour directly to the right, at exactly Left+30 on the same Top.
        ' Its g edge touches this piece's d edge, so the number found is later paired with
        ' chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle30_6.Left + 30 = ctrl2.Left) And (triangle30_6.Top = ctrl2.Top) Then
                                    ' The g edge accepts colour 1 or 4. A match sets trd1 and
                                    ' stores the number in chiffre3g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled by the snap above, so a rejection
                                        ' here must re-enable it as well as move it back.
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        triangle30_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Looks for a neighbour exactly 53 pixels above at the same Left. Its b edge touches this
        ' piece's h edge, so it must be colour 3 or 4 and its number is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If (triangle30_6.Top - 53 = ctrl3.Top) And (triangle30_6.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        triangle30_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the even-numbered names triangleN_2, triangleN_4 and triangleN_6. It
        ' runs whether or not a snap happened. Any other disabled piece at exactly the same Top
        ' and Left sends this piece back and ends the handler before the form and the counter.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because this piece is itself an
                            ' even-numbered, disabled control after snapping, and without it the
                            ' piece would match its own position.
                            If (triangle30_6.Top = ctrl4.Top) And (triangle30_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle30_6") Then
                                triangle30_6.Enabled = True
                                triangle30_6.Top = triangle30_1.Top
                                triangle30_6.Left = triangle30_1.Left
                                triangle30_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise form for mode 1. Row 1 (chiffre1, chiffre2, signe1) always holds the
        ' snapped edge pair. Rows 2 and 3 are filled only when trd1 or trh1 matched.
        If trg1 = 1 Then
            calc = New calculseul
            calc.Show()
            ' The form is shown and Timer2 is started with valide set to "1" before any field is
            ' filled. The field values are assigned afterwards on the already visible form.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Row 1 pairs the placed piece's d number chiffre2d with this piece's chiffre1g.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. For example, chiffre2d 3 and
                ' chiffre1g 9 give 9 - 3, so the answer is never negative. With equal values the
                ' Else branch runs, and the order makes no difference.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd for each multiplication row. Only the display order
                ' changes, not the product.
                Randomize()
                ' Rnd returns a value in [0,1), so this yields 1 or 2. For example, Rnd = 0.7
                ' gives Int(2.4) = 2, which puts chiffre1g first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' Row 2 shows the right neighbour's pair, chiffre3g against this piece's chiffre1d. It
            ' uses the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' Row 3 shows the pair with the piece above, chiffre4b against this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' Rows without a matching neighbour show "/" and their result box is disabled, so only
            ' edges that really touch can be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' The total box is disabled only when the snapped edge is the sole pair, that is, when
            ' neither extra neighbour matched.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operand labels get the nombrechiffre
            ' prefix. Row 1 is always labelled because this block only runs after a snap.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Mode 2 tries to put this piece just left of a placed piece. It runs only when mode 1
        ' snapped nothing, and it uses the same name scan and the same height limit.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Here the placed piece's g edge touches this piece's d edge. The
                                ' g colour must be 1 or 4, and the number found is paired with
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Tolerance for the spot 30 pixels left of the placed piece. For
                                ' example, ctrl.Left 200 and this piece at Left 176 gives
                                ' 176-200+30 = 6, which is within 10, so the piece snaps to Left
                                ' 170.
                                If (triangle30_6.Top - ctrl.Top <= 10) And (triangle30_6.Top - ctrl.Top >= -10) And (triangle30_6.Left - ctrl.Left + 30 <= 10) And (triangle30_6.Left - ctrl.Left + 30 >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_6.Top = ctrl.Top
                                        triangle30_6.Left = ctrl.Left - 30
                                        triangle30_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this mode's snap. Nothing in this
                                        ' handler resets it.
                                        gauche = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second neighbour, exactly 30 pixels to the left on the same Top. Its d edge (colour
            ' 2 or 4) meets this piece's g edge, and the number is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle30_6.Left - 30 = ctrl2.Left) And (triangle30_6.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The piece-above check is identical to mode 1's, but it records its result in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If (triangle30_6.Top - 53 = ctrl3.Top) And (triangle30_6.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in mode 1. It sends the piece back, re-enabled, if another
            ' disabled even-numbered piece occupies exactly this position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle30_6.Top = ctrl4.Top) And (triangle30_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle30_6") Then
                                    triangle30_6.Enabled = True
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    triangle30_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The mode 2 form pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g in
            ' row 2 and chiffre4b with chiffre1h in row 3. It uses the same operation rules as the
            ' mode 1 form.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction. When the values are equal the Else branch
                    ' runs, which gives the same displayed numbers either way.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the piece above matched.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and disabled exactly as in the mode 1 form.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' Labels are prefixed only for the rows that are present.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 tries to put this piece directly below a placed piece. It runs only when neither
        ' side placement snapped.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Tolerance for the spot 53 pixels below the placed piece. For
                                ' example, ctrl.Top 100 and this piece at Top 148 gives 148-100-53
                                ' = -5, which is within 10, so the piece snaps to Top 153 at
                                ' ctrl's Left.
                                If (triangle30_6.Top - ctrl.Top - 53 <= 10) And (triangle30_6.Top - ctrl.Top - 53 >= -10) And (triangle30_6.Left - ctrl.Left <= 10) And (triangle30_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The placed piece's b edge (colour 3 or 4) touches this
                                        ' piece's h edge, so chiffre2b is later paired with
                                        ' chiffre1h.
                                        triangle30_6.Top = ctrl.Top + 53
                                        triangle30_6.Left = ctrl.Left
                                        triangle30_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this mode the extra neighbours are the side pieces. trd3 records a left
            ' neighbour's d edge, and trh3 records a right neighbour's g edge, not a piece above
            ' as trh1 and trh2 do.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' The left neighbour must sit at exactly Left-30 on the same
                                    ' Top. Its number chiffre3d is paired with chiffre1g.
                                    If (triangle30_6.Left - 30 = ctrl2.Left) And (triangle30_6.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a right neighbour at exactly Left+30. Its g edge (colour 1 or 4) meets
            ' this piece's d edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle30_6.Left + 30 = ctrl3.Left) And (triangle30_6.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the other modes.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle30_6.Top = ctrl4.Top) And (triangle30_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle30_6") Then
                                    triangle30_6.Enabled = True
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    triangle30_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The mode 3 form pairs chiffre2b with chiffre1h in row 1, chiffre3d with chiffre1g in
            ' row 2 and chiffre4g with chiffre1d in row 3.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Larger first applies to "-" and ":". Multiplication order is random, and
                ' addition keeps the neighbour's number first.
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If
                ' Row 2 is filled only for a matched left neighbour.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 holds the right neighbour's pair in this mode.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and disabled exactly as in the other two forms.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                ' The total box is disabled when only the snapped edge matched.
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' If no mode snapped, the piece returns to triangle30_1's position and stays enabled. This
        ' also covers a drop at or below the socle1 height limit.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_6.Top = triangle30_1.Top
            triangle30_6.Left = triangle30_1.Left
        End If
        ' The counter rises once per successful drop. Drops that ended early on a mismatch or an
        ' overlap never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
