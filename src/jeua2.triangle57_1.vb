' Handles the release of the draggable piece triangle57_1 on Panel1. A right-button release swaps
' it for triangle57_2, and a left release tries to lock it against an already placed, disabled
' piece whose name ends in _2, _4 or _6. Three attachment tries run in a fixed order: beside a
' placed piece's right side, then its left side, then above it. Each later try runs only if the
' earlier ones found nothing, and after a snap the piece's other sides are checked for exact
' neighbours. couleur_triangle and chiffrage are driven through the shared couleur1 and chiffre
' strings, and their answers are read back from couleur and from chiffred, chiffreg or chiffreh. A
' lock opens a new calculseul form with up to three operand pairs whose sign depends on operation
' and bumps compteurtriangle; a rejected or unmatched drop sends the piece back to triangle57_2's
' position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Everything this handler learns is kept in form-level fields (the tr flags, the chiffre
    ''' values, couleur, the triangle name strings). That is why the flags are reset below on every
    ''' release before any search starts: values from a previous release would otherwise leak into
    ''' the new calculseul form.
    ''' </summary>
    Private Sub triangle57_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_1.MouseUpEvent
        ' Button 2 is tested before button 1, so a right release hides this piece, shows
        ' triangle57_2 on top of it and stops. On that path no flag, counter or position is
        ' touched.
        If e.button = 2 Then
            triangle57_1.Visible = False
            triangle57_2.Visible = True
            triangle57_2.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any button value other than 2 still falls
        ' through to the placement searches below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' trg1, trg2 and trg3 record which of the three anchoring tries locked the piece. The trd
        ' and trh flags of the same number record whether a second and third neighbour was found
        ' for that try, and they decide which rows of the calculseul form get numbers.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers carried by this piece, each written next to the number read from whatever
        ' touches the matching side. chiffre1g (1) meets chiffre2d or chiffre3d, chiffre1d (6)
        ' meets chiffre3g or chiffre2g, and chiffre1b (3) meets chiffre4h or chiffre2h.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 3

        ' First try: the piece may sit against the right side of a placed piece. Names triangle1_2
        ' through triangle61_6 are built with even suffixes only, and for each name every control
        ' in Panel1 is scanned. A name with no control is therefore just skipped, and the cost
        ' grows with 183 names times the control count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b


                ' ctrl is a shared variable; after this loop it holds whatever control was last
                ' visited, not necessarily the match.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. As an anchor, a piece must also
                        ' have a Top smaller than socle1.Top minus one piece height
                        ' (triangle1_1.Height). The neighbour searches further down do not apply
                        ' this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and
                            ' returns the rest. For triangle12_4 that is "12_4", so couleur1
                            ' becomes "coul12_4d"; the final letter picks which side of that piece
                            ' is asked about.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"


                            ' couleur_triangle is called after couleur1 is set, and its answer is
                            ' read from couleur just below, so this order must be kept.
                            couleur_triangle()


                            ' Accepts a drop within 10 px either way of the spot 30 px right of
                            ' ctrl at the same Top. Example: ctrl at Left 200, Top 100 and this
                            ' piece released at Left 235, Top 95 gives 235 - 230 = 5 and 95 - 100
                            ' = -5, both in range.
                            If triangle57_1.Top - ctrl.Top <= 10 And triangle57_1.Top - ctrl.Top >= -10 And triangle57_1.Left - (ctrl.Left + 30) <= 10 And triangle57_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side any couleur from 1 to 4 is accepted; any other
                                ' value rejects the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage is fed the same coul string, and its result for
                                    ' this side is taken from chiffred on the next line.
                                    chiffrage()


                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because every neighbour
                                    ' check below compares positions with =, so a piece left a few
                                    ' pixels off would find nothing. Disabling the piece marks it
                                    ' as placed by the same test used for all other pieces.
                                    triangle57_1.Top = ctrl.Top
                                    triangle57_1.Left = ctrl.Left + 30
                                    triangle57_1.Enabled = False
                                    ' The scan goes on after a match, so a later control in the
                                    ' same scan is measured against the snapped position and can
                                    ' still overwrite chiffre2d or send the piece back.
                                    trg1 = 1

                                Else
                                    ' A touching piece with an unaccepted couleur sends this piece
                                    ' back to triangle57_2's position and ends the handler, so no
                                    ' form opens and the counter is not bumped.
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Second side of try 1 looks for a placed piece exactly 30 px right of the snapped
        ' position at the same Top. Equality only works because the snap above put this piece on
        ' the same grid as its anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour on this side is asked about through its g string,
                                ' not its d string.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If triangle57_1.Left + 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then


                                    ' Only couleur 3 or 4 is accepted here. Anything else undoes
                                    ' the whole placement, which is why Enabled is restored along
                                    ' with the position.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g is later paired with chiffre1d (6) on row two
                                        ' of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        triangle57_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third side of try 1 looks for a placed piece whose Top is exactly 53 px below this one
        ' at the same Left, asked about through its h string; only couleur 2 or 4 is accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"


                                couleur_triangle()


                                ' 53 px is the vertical step between stacked pieces, matching the
                                ' offset used in the third try.
                                If triangle57_1.Top + 53 = ctrl3.Top And triangle57_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre4h feeds row three of the form, paired with
                                        ' chiffre1b (3).
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        triangle57_1.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard: any disabled piece with an odd suffix (_1, _3, _5) sitting exactly on
        ' this piece's position makes the drop invalid. It runs even when try 1 failed, so a piece
        ' landing exactly on another is sent back before the left and above tries.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps this piece, itself ending in _1 and just
                            ' disabled by a snap, from matching its own position.
                            If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then

                                ' Enabled is restored because a successful snap above left it
                                ' False.
                                triangle57_1.Enabled = True
                                triangle57_1.Top = triangle57_2.Top
                                triangle57_1.Left = triangle57_2.Left

                                triangle57_1.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next



        ' Try 1 locked the piece, so a fresh calculseul form is created and shown. Its rows are
        ' filled after Show, and every successful release opens another form.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()


            ' operation picks one sign for every row. For 1 (addition) the neighbour's number is
            ' written first and this piece's number second.
            If operation = 1 Then

                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' Subtraction puts the larger number first so the difference is not negative.
                ' Equal values take the Else branch, which gives the same pair. Example: chiffre2d
                ' = 4 and chiffre1g = 1 gives 4 - 1.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = "-"


            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Since Rnd is at least 0 and below 1,
                ' Int(2 * Rnd + 1) is always 1 or 2, which picks the order of the two factors at
                ' random.
                Randomize()
                mul = Int((2) * Rnd + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division orders the pair the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"

            End If


            ' Row two gets numbers only when the second neighbour was found; otherwise it is
            ' blanked further down.
            If trd1 = 1 Then


                If operation = 1 Then

                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre3g = 2 and chiffre1d = 6, 2 > 6 is false, so the row reads 6 -
                    ' 2.
                    If chiffre3g > chiffre1d Then

                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' The factor order is drawn anew for each row, so one form can show rows in
                    ' different orders.
                    Randomize()
                    mul = Int((2) * Rnd + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"

                End If
            End If

            ' Row three likewise needs the piece found 53 px below.
            If trh1 = 1 Then


                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h

                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"

                End If
            End If


            ' A missing neighbour is shown as "/" and its result box is disabled, so the user
            ' answers only rows that hold a pair.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' total is disabled only when row one is the single row in use.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' With chiffremultiple set to 1, both operand labels of row one get nombrechiffre
            ' followed by " x", and rows two and three get them only when their neighbour was
            ' found.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second try, only when try 1 found no anchor. It is the same scan, now accepting a drop
        ' within 10 px of the spot 30 px left of a placed piece. The anchor is asked about through
        ' its g string and must have couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: ctrl at Left 200, Top 100 gives a target Left of 170,
                                ' so a release at Left 165, Top 104 qualifies (165 - 170 = -5, 104
                                ' - 100 = 4).
                                If triangle57_1.Top - ctrl.Top <= 10 And triangle57_1.Top - ctrl.Top >= -10 And triangle57_1.Left - (ctrl.Left - 30) <= 10 And triangle57_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre2g is later paired with chiffre1d (6) on row one.
                                        ' After the snap this piece sits at exactly ctrl.Left -
                                        ' 30.
                                        chiffre2g = chiffreg
                                        triangle57_1.Top = ctrl.Top
                                        triangle57_1.Left = ctrl.Left - 30
                                        triangle57_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        ' As in try 1, a wrong couleur ends the handler before the
                                        ' counter or any form is reached.
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Try 2 neighbour check looks exactly 30 px left of the snapped piece, through its d
            ' string. As with the d side in try 1, any couleur from 1 to 4 is accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle57_1.Left - 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g (1) on row
                                            ' two.
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece exactly 53 px below follows the same rule as in try 1: h string, couleur 2
            ' or 4, result into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"


                                    couleur_triangle()


                                    If triangle57_1.Top + 53 = ctrl3.Top And triangle57_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = (chiffreh)
                                            trh2 = 1

                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as after try 1, now measured at the position reached by try 2.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then


                                    triangle57_1.Enabled = True
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left

                                    triangle57_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for try 2: rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4h with chiffre1b, under the same sign and ordering rules as the first form.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()


                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' Example: chiffre2g = 2 and chiffre1d = 6 gives 2 > 6 false, so the row reads
                    ' 6 - 2.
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
                    mul = Int((2) * Rnd + 1)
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

                ' Row two is filled only when the d-side neighbour was found.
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
                        mul = Int((2) * Rnd + 1)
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
                ' Row three is filled only when the piece below was found.
                If trh2 = 1 Then


                    If operation = 1 Then

                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then

                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2) * Rnd + 1)
                        If mul = 1 Then

                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then

                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are blanked with "/" and their result box disabled, as
                ' in the first form.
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

                ' With both extra rows blank, total is disabled as well.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If


                ' Labels for the multiple mode follow the same row rules as the first form.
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


        ' Third try runs only when neither side try anchored the piece. It accepts a drop roughly
        ' 53 px above a placed piece at nearly the same Left, with the anchor again limited to
        ' pieces above socle1.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor is asked about through its h string and must have
                                ' couleur 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Example: ctrl.Top = 300, ctrl.Left = 120 and a release at Top
                                ' 250, Left 115 gives 250 - 300 + 53 = 3 and 115 - 120 = -5, both
                                ' within 10.
                                If triangle57_1.Top - ctrl.Top + 53 <= 10 And triangle57_1.Top - ctrl.Top + 53 >= -10 And triangle57_1.Left - ctrl.Left <= 10 And triangle57_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh
                                        ' Snap so this piece sits exactly 53 px above the anchor;
                                        ' in the example Top becomes 247 and Left 120.
                                        triangle57_1.Top = ctrl.Top - 53
                                        triangle57_1.Left = ctrl.Left
                                        triangle57_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side checks for try 3 look both 30 px left (d string, couleur 1 to 4) and 30 px
            ' right (g string, couleur 3 or 4) of the snapped piece. Both set trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle57_1.Left - 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d from the left-hand neighbour is what row
                                            ' two of the third form shows, paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour of try 3 also sets trd3, and its number is stored in
            ' chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"


                                    couleur_triangle()


                                    If triangle57_1.Left + 30 = ctrl3.Left And triangle57_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard again, now at the position reached by try 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then


                                    triangle57_1.Enabled = True
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left

                                    triangle57_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for try 3: row one pairs chiffre2h with chiffre1b, row two pairs chiffre3d with
            ' chiffre1g when trd3 is set, and row three pairs chiffre4h with chiffre1b when trh3
            ' is set.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()


                If operation = 1 Then

                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' Example: chiffre2h = 5 and chiffre1b = 3 gives 5 > 3, so the row reads 5 -
                    ' 3.
                    If chiffre2h > chiffre1b Then

                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = "-"


                ElseIf operation = 3 Then


                    ' Factor order for row one is drawn here, independently of the other rows.
                    Randomize()
                    mul = Int((2) * Rnd + 1)
                    If mul = 1 Then

                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"

                End If

                ' Row two depends on trd3, which either side check above may have set.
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
                        mul = Int((2) * Rnd + 1)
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
                If trh3 = 1 Then


                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then

                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"

                    End If
                End If

                ' Blank rows are marked "/" and locked exactly as in the other two forms.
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

                ' Label filling for multiple mode uses the same row rules as the other forms.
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
        ' A release counts when any anchoring try succeeded, even if no side neighbour was found.
        ' compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was found, so the piece goes back to triangle57_2's position. It is still
        ' enabled here because only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle57_1.Top = triangle57_2.Top
            triangle57_1.Left = triangle57_2.Left
        End If
    End Sub

End Class
