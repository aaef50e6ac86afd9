' Handles the release of one draggable triangle piece: it snaps the piece next to a piece already
' placed on the board, then builds an arithmetic exercise from the values on the sides that touch.
' Placed pieces are recognised by Enabled = False and by names of the form
' triangle{number}_{suffix}, and the handler finds them by walking Panel1.Controls by name rather
' than holding references. Three snap positions are tried in a fixed order: right of, left of, and
' below a placed piece. Once one succeeds, the piece's other sides are checked against pieces at
' exact offsets of 30 pixels sideways or 53 pixels vertically. Colour and value lookups go through
' shared fields: couleur1 and chiffre are set just before couleur_triangle() and chiffrage() are
' called, and couleur, chiffred, chiffreg and chiffreb are read right after. A placement that
' passes every check opens a new calculseul window holding up to three operand pairs and raises
' the on-screen piece counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over this piece. Apart from the right-button swap, the flow is:
    ''' reset the per-call flags, try three snap positions in order, verify the other sides against
    ''' exact neighbours, and reject a spot already taken by another even-suffixed piece. It then
    ''' opens the exercise window and increments the counter. Every rejection sends the piece back
    ''' to triangle4_1's position and leaves through Exit Sub before any window opens.
    ''' </summary>
    Private Sub triangle4_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_2.MouseUpEvent
        ' Button 2 hides this piece and shows triangle4_3 in its place. The placement checks below
        ' do not run for triangle4_2 after a right release.
        If (e.button = 2) Then
            triangle4_2.Visible = False
            triangle4_3.Visible = True
            ' BringToFront draws the swapped-in piece above any controls it overlaps in the panel.
            triangle4_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. Any button other than 1 and 2 still falls
        ' through to the placement logic below, with _mouseDown unchanged.
        If (e.button = 1) Then _mouseDown = False
        ' The nine tr flags are shared fields, so they are cleared on every release; a 1 left over
        ' from an earlier drop would make later branches skip work or add rows. Suffix 1 belongs
        ' to the right-of attempt, 2 to the left-of attempt and 3 to the below attempt. In each
        ' group trg marks the snap itself, and trd and trh mark the two extra sides checked after
        ' it.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values for this piece's three sides. In the main exercise row, chiffre1g is paired
        ' with a right-of snap, chiffre1d with a left-of snap and chiffre1h with a below snap.
        chiffre1g = 8
        chiffre1d = 6
        chiffre1h = 1

        ' First attempt: place this piece to the right of a placed piece. Suffixes 1, 3 and 5 are
        ' the pieces it may attach to, and piece numbers run from 1 to 61, so each pass builds 183
        ' names.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 this gives triangle12_3.
                triangle = "triangle" & a & "_" & b

                ' Each name is matched by a full walk of Panel1.Controls, so a name with no
                ' control on the panel simply matches nothing.
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Enabled = False marks a piece already placed on the board. The height
                        ' test keeps low drops out of this pass: with socle1.Top = 500 and
                        ' triangle1_1.Height = 53, the piece's Top must be less than 447, that is,
                        ' higher on screen.
                        If ctrl.Enabled = False And triangle4_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of triangle and keeps
                            ' the rest, so triangle12_3 gives coul12_3d. The trailing letter
                            ' selects which of the placed piece's entries is looked up; this
                            ' attempt uses d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle() is called with couleur1 already set, and couleur
                            ' is read afterwards, so the assignment must come first. The lookup
                            ' runs for every placed piece, including those too far away to snap
                            ' to.
                            couleur_triangle()
                            ' Snap window of 10 pixels each way around a spot 30 pixels right of
                            ' the placed piece. Example: placed piece at Left 100, Top 200; a drop
                            ' at Left 135, Top 195 gives differences of 5 and -5, both in range,
                            ' so the piece snaps to Left 130, Top 200.
                            If (triangle4_2.Top - ctrl.Top <= 10 And triangle4_2.Top - ctrl.Top >= -10 And triangle4_2.Left - (ctrl.Left + 30) <= 10 And triangle4_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' In this handler colour 4 is accepted on every side, while 1 is
                                ' accepted only for d entries, 2 only for g entries and 3 only for
                                ' b entries.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is called with chiffre holding the entry name,
                                    ' and chiffred is copied immediately, before a later call can
                                    ' overwrite it. The copy becomes the neighbour's number in the
                                    ' first exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' checks below use plain equality instead of a tolerance.
                                    triangle4_2.Top = ctrl.Top
                                    triangle4_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so the scans in this
                                    ' handler treat it like the rest of the board.
                                    triangle4_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The piece is near a placed piece but the colour does not
                                    ' match. It goes back to triangle4_1's position and the
                                    ' handler leaves at once, so the left-of and below attempts
                                    ' are not tried and the counter is unchanged.
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-neighbour check: looks for a placed odd-suffixed piece exactly 30 pixels to the
        ' right at the same Top and reads its g entry. A match fills the second exercise row.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If (ctrl2.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match, no tolerance: with this piece at Left 130, only a
                                ' piece at Left 160 with the same Top qualifies.
                                If (triangle4_2.Left + 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour on any touching side undoes the whole
                                        ' placement. The piece returns to triangle4_1's spot and
                                        ' is re-enabled, because the snap had disabled it and a
                                        ' disabled piece counts as placed. trg1 stays 1, but Exit
                                        ' Sub means no window opens and nothing is counted.
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        triangle4_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Upper-neighbour check: a placed piece at the same Left and exactly 53 pixels higher,
        ' compared through its b entry. A match fills the third exercise row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With this piece at Top 253, only a piece at Top 200 with the
                                ' same Left qualifies.
                                If (triangle4_2.Top - 53 = ctrl3.Top And triangle4_2.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        triangle4_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' Overlap check against pieces with even suffixes 2, 4 and 6. It runs whether or not the
        ' snap above succeeded, and before the exercise window is built, so a spot already held by
        ' another even-suffixed piece rejects the drop.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If (ctrl4.Enabled = False) Then
                            ' The name test is needed because this piece disabled itself on the
                            ' snap and would otherwise match its own position.
                            If (triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2") Then
                                triangle4_2.Enabled = True
                                triangle4_2.Top = triangle4_1.Top
                                triangle4_2.Left = triangle4_1.Left
                                triangle4_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' The exercise window is built only after every check has passed. A new calculseul
        ' instance is created for each drop, and this code does not close earlier ones.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation picks the sign: 1 for addition, 2 for subtraction, 3 for multiplication, 4
            ' for division. Any other value leaves row one's numbers and sign unset by this code.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, which keeps the difference
                ' non-negative. With chiffre2d = 5 and chiffre1g = 8 the test fails and the row
                ' reads 8 - 5; equal values take the Else branch and give the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Multiplication shows the two numbers in random order. Int(2 * Rnd() + 1) yields
                ' 1 or 2 because Rnd returns values from 0 up to but not including 1. For example,
                ' Rnd = 0.7 gives Int(2.4) = 2, so chiffre1g is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, larger value first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If

            ' Second row: the right neighbour's g value paired with this piece's chiffre1d, using
            ' the same ordering rules as row one.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' Third row: the upper neighbour's b value paired with chiffre1h, with the same
            ' per-operation ordering.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A row with no neighbour is shown as slashes and its result box is disabled, so only
            ' rows backed by a real contact can be answered.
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
            ' The total box is disabled only when both extra rows are missing; with at least one
            ' of them present, this code leaves the total untouched.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of an active row gets a label made of
            ' nombrechiffre followed by x. Labels for rows shown as slashes are left alone.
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

        ' Second attempt, run only when the right-of snap found nothing: place this piece 30
        ' pixels to the left of a placed piece, matched through that piece's g entry.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False And triangle4_2.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, centred 30 pixels left of the placed
                                ' piece. A placed piece at Left 100, Top 200 accepts drops with
                                ' Left 60 to 80 and Top 190 to 210, and the piece snaps to Left
                                ' 70, Top 200.
                                If (triangle4_2.Top - ctrl.Top <= 10 And triangle4_2.Top - ctrl.Top >= -10 And triangle4_2.Left - (ctrl.Left - 30) <= 10 And triangle4_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_2.Top = ctrl.Top
                                        triangle4_2.Left = ctrl.Left - 30
                                        triangle4_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt in this handler;
                                        ' other outcomes leave it as it was.
                                        gauche = 1
                                    Else
                                        ' Same early exit as in the first attempt: a colour
                                        ' mismatch with a nearby piece ends the handler, and the
                                        ' below attempt is not tried.
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-neighbour check: a placed piece exactly 30 pixels further left, read through
            ' its d entry. A match fills row two with chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With this piece at Left 70, only a piece at Left 40 with the
                                    ' same Top qualifies.
                                    If (triangle4_2.Left - 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first attempt, the piece is re-enabled
                                            ' because the snap disabled it.
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper-neighbour check, identical to the one in the first attempt, filling chiffre4b
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle4_2.Top - 53 = ctrl3.Top And triangle4_2.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Same overlap check as in the first attempt; it also runs when this attempt found no
            ' spot.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2") Then
                                    triangle4_2.Enabled = True
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    triangle4_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Exercise window for a left-of placement: row one pairs chiffre2g with chiffre1d, row
            ' two the left neighbour's chiffre3d with chiffre1g, and row three chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 against chiffre1d = 6 gives 9 - 6; chiffre2g = 2
                    ' gives 6 - 2.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row two for a left-of placement, present only when the left neighbour matched.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row three is the upper neighbour's chiffre4b against chiffre1h, as in the first
                ' attempt.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Missing rows and the total are blanked and locked exactly as for the first
                ' attempt.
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
                ' Prefix labels are applied only to rows that are present, as above.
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

        ' Third attempt, run only when neither side snap worked: place this piece directly below a
        ' placed piece, 53 pixels lower at the same Left, matched through that piece's b entry.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False And triangle4_2.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a placed piece at Top 200, Left 100 accepts drops with
                                ' Top 243 to 263 and Left 90 to 110. A drop at Top 250 gives 250 -
                                ' 200 - 53 = -3, so the piece snaps to Top 253, Left 100.
                                If (triangle4_2.Top - ctrl.Top - 53 <= 10 And triangle4_2.Top - ctrl.Top - 53 >= -10 And triangle4_2.Left - (ctrl.Left) <= 10 And triangle4_2.Left - (ctrl.Left) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffreb is copied right after chiffrage() and becomes
                                        ' the first number of row one for this placement.
                                        chiffre2b = chiffreb
                                        triangle4_2.Top = ctrl.Top + 53
                                        triangle4_2.Left = ctrl.Left
                                        triangle4_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A colour mismatch here also ends the handler; since no
                                        ' other attempt remains, the piece simply goes back to
                                        ' triangle4_1's spot.
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below placement, left side: a placed piece exactly 30 pixels to the left, read
            ' through its d entry. Its value goes to chiffre3d for row two.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle4_2.Left - 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Below placement, right side: a placed piece exactly 30 pixels to the right, read
            ' through its g entry. Its value goes to chiffre4g, which is paired with chiffre1d in
            ' row three.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle4_2.Left + 30 = ctrl3.Left And triangle4_2.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check again; a hit undoes the below placement before any window is
            ' built.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2") Then
                                    triangle4_2.Enabled = True
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    triangle4_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Exercise window for a below placement: row one pairs chiffre2b with chiffre1h, row
            ' two chiffre3d with chiffre1g, and row three chiffre4g with chiffre1d.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row two is present only when the left-side neighbour matched during the below
                ' placement.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row three uses chiffre4g from the right-side neighbour, with the same
                ' per-operation ordering as the other rows.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Rows without a neighbour are blanked and locked as in the other two attempts.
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

        ' No attempt snapped, so the piece returns to triangle4_1's position. This covers drops
        ' too low for the height test and drops away from every placed piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_2.Top = triangle4_1.Top
            triangle4_2.Left = triangle4_1.Left
        End If

        ' A successful placement that passed every check adds one to compteurtriangle and shows it
        ' in compteur. Rejected drops already left through Exit Sub and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
