' Handles the mouse release on triangle47_1. A right release swaps the visible piece for
' triangle47_2. Any other release tries to snap triangle47_1 next to a piece already placed,
' meaning a disabled triangle control with an even suffix, first to its right, then to its left,
' then above it. A side is accepted only if couleur_triangle, run on a key built from the
' neighbour's name and side letter, leaves an allowed couleur value; chiffrage then supplies the
' neighbour's number through chiffreg, chiffred or chiffreh. After a snap the code checks further
' neighbours, rejects a spot already held by an odd-suffixed piece, and opens a calculseul form
' whose arithmetic rows pair neighbour numbers with this piece's own values. A rejection sends
' triangle47_1 back to triangle47_2's position; a success raises compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle47_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_1.MouseUpEvent


        ' Button 2 is the right button and swaps in triangle47_2 for this piece. Button 1 ends the
        ' drag. The placement checks below do not run after a right release.
        If e.button = 2 Then
            ' Only the visibility of the pair changes. triangle47_1 keeps its Top, Left and
            ' Enabled state, so a later release on it starts from wherever it was left.
            triangle47_1.Visible = False
            triangle47_2.Visible = True
            ' BringToFront puts triangle47_2 at the top of the z-order so it is drawn over any
            ' piece it overlaps.
            triangle47_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release of any button other than 2 still runs every
        ' placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record which placements and neighbours were found on this release. They
        ' are shared variables, so they are cleared here; otherwise flags left from an earlier
        ' release would change which calculseul rows get filled or blanked.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece's g, d and b sides. Each is the second operand in the
        ' calculseul row built against a neighbour touching that side.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 7

        ' First attempt, snapping to the right of a placed piece. The name loop covers 61 numbers
        ' times the suffixes 2, 4 and 6, which is 183 names, and each name scans all of
        ' Panel1.Controls. Only even-suffixed controls can serve as the anchor.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' Builds a name such as "triangle12_4". The For Each below compares it with each
                ' control's Name instead of looking the control up directly.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a piece as placed, the same mark this handler
                        ' gives triangle47_1 on a snap. The Top test keeps only pieces that sit
                        ' more than one triangle1_1 height above socle1's top edge.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" has 8 characters, so Mid from position 9 returns the rest
                            ' of the name. "triangle12_4" gives "12_4", and the key becomes
                            ' "coul12_4d". couleur_triangle runs right after couleur1 is set, and
                            ' couleur is tested after it returns.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            couleur_triangle()

                            ' A tolerance box of 10 pixels either way around the spot 30 pixels
                            ' right of the anchor. With the anchor at Left 100, Top 50, a drop at
                            ' Left 137, Top 55 gives 137 - 130 = 7 and 55 - 50 = 5, both within
                            ' range, so it matches.
                            If triangle47_1.Top - ctrl.Top <= 10 And triangle47_1.Top - ctrl.Top >= -10 And (triangle47_1.Left - (ctrl.Left + 30)) <= 10 And (triangle47_1.Left - (ctrl.Left + 30)) >= -10 Then

                                ' On the anchor's d side, couleur values 1 to 4 are all accepted.
                                ' Any other value is a mismatch and rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre receives the same key that couleur1 had. chiffrage
                                    ' is then called, and the anchor's number is read from
                                    ' chiffred into chiffre2d for calculseul row 1.
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snaps to exact coordinates. This is needed because the
                                    ' neighbour and occupancy checks below compare positions with
                                    ' =, not with a tolerance.
                                    triangle47_1.Top = ctrl.Top
                                    triangle47_1.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same placed mark that the
                                    ' Enabled = False tests here look for. The For Each keeps
                                    ' going after a match, and later controls are compared against
                                    ' the snapped position.
                                    triangle47_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece to triangle47_2's position
                                    ' and leaves the handler at once. No form opens and the
                                    ' counter does not change.
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If

                Next

            Next

        Next

        ' Runs only after a right-side snap. It looks for a second placed piece touching
        ' triangle47_1's other side, on the same row.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        ' The anchor name loop covers only suffixes 2, 4 and 6, and triangle47_1's
                        ' own suffix is 1. So this check can only find other pieces.
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Uses the neighbour's g side, because that side faces
                                ' triangle47_1 when the neighbour sits 30 pixels to its right.
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()

                                ' Exact equality is used because placed pieces sit on exact
                                ' snapped offsets. A neighbour 30 pixels right on the same Top is
                                ' the one adjacent on that side.
                                If (triangle47_1.Left + 30) = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then

                                    ' On a g side, only couleur 2 or 4 is accepted. This is
                                    ' narrower than the 1 to 4 allowed on a d side.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffre3g is paired later with chiffre1d in calculseul
                                        ' row 2.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        ' Undoes the snap. Enabled goes back to True because the
                                        ' first pass had disabled triangle47_1, and leaving it
                                        ' disabled would make it look placed.
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        triangle47_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If

        ' Also runs only after a right-side snap. It looks for a placed piece directly below
        ' triangle47_1.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                ' Uses the neighbour's h side. A match adds calculseul row 3,
                                ' pairing chiffre4h with chiffre1b.
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()

                                ' 53 pixels is the vertical step between rows. A piece at the same
                                ' Left and at Top + 53 is the one beneath. For example,
                                ' triangle47_1 at Top 100 looks for a neighbour at Top 153.
                                If (triangle47_1.Top + 53) = ctrl3.Top And triangle47_1.Left = ctrl3.Left Then

                                    ' On an h side, only couleur 1 or 4 is accepted.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        ' Rejects the whole placement, not just this neighbour.
                                        ' The right-side snap and any flags set so far are
                                        ' abandoned because the handler exits before the counter
                                        ' and the form.
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        triangle47_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If

        ' Occupancy check over odd suffixes 1, 3 and 5. It runs whether or not a snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle47_1 has suffix 1 and would always match its own position,
                            ' so its name is excluded. Any other disabled odd piece at exactly the
                            ' same Top and Left means the spot is taken.
                            If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then

                                ' Enabled is set to True before and after the move, so the piece
                                ' ends up usable again at triangle47_2's position. The handler
                                ' returns before the form or the counter.
                                triangle47_1.Enabled = True
                                triangle47_1.Top = triangle47_2.Top
                                triangle47_1.Left = triangle47_2.Left
                                triangle47_1.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Reached only when the right-side snap passed every check. A new calculseul form is
        ' created and shown on each successful release, then its labels are filled while it is
        ' visible.
        If trg1 = 1 Then

            Dim calculseul As New calculseul()
            calculseul.Show()

            ' operation selects the row layout: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". Any other value leaves signe1 and the row 1 operands unset.
            If operation = 1 Then

                calculseul.chiffre1.Text = (chiffre2d)
                calculseul.chiffre2.Text = (chiffre1g)
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first, so the row never asks for a
                ' negative result. With chiffre2d = 3 and chiffre1g = 2 the row reads 3 - 2. On
                ' equal values the Else branch runs, which gives the same text.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = (chiffre2d)
                    calculseul.chiffre2.Text = (chiffre1g)
                Else
                    calculseul.chiffre1.Text = (chiffre1g)
                    calculseul.chiffre2.Text = (chiffre2d)
                End If

                calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2. A draw of 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    calculseul.chiffre1.Text = (chiffre2d)
                    calculseul.chiffre2.Text = (chiffre1g)
                Else
                    calculseul.chiffre1.Text = (chiffre1g)
                    calculseul.chiffre2.Text = (chiffre2d)
                End If

                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction. The dividend is the
                ' larger number, though it is not checked to be an exact multiple.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = (chiffre2d)
                    calculseul.chiffre2.Text = (chiffre1g)
                Else
                    calculseul.chiffre1.Text = (chiffre1g)
                    calculseul.chiffre2.Text = (chiffre2d)
                End If

                calculseul.signe1.Text = ":"

            End If


            ' Row 2 is filled only when a neighbour was found on the right side. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d using the same four operation
            ' layouts as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculseul.chiffre3.Text = (chiffre3g)
                    calculseul.chiffre4.Text = (chiffre1d)
                    calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre3g = 5 and chiffre1d = 3 the row reads 5 - 3. If the values were
                    ' swapped, the Else branch would still put 5 first.
                    If chiffre3g > chiffre1d Then

                        calculseul.chiffre3.Text = (chiffre3g)
                        calculseul.chiffre4.Text = (chiffre1d)
                    Else
                        calculseul.chiffre3.Text = (chiffre1d)
                        calculseul.chiffre4.Text = (chiffre3g)
                    End If

                    calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' The random draw is made again for each row, so each multiplication row picks
                    ' its operand order independently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul.chiffre3.Text = (chiffre3g)
                        calculseul.chiffre4.Text = (chiffre1d)
                    Else
                        calculseul.chiffre3.Text = (chiffre1d)
                        calculseul.chiffre4.Text = (chiffre3g)
                    End If

                    calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculseul.chiffre3.Text = (chiffre3g)
                        calculseul.chiffre4.Text = (chiffre1d)
                    Else
                        calculseul.chiffre3.Text = (chiffre1d)
                        calculseul.chiffre4.Text = (chiffre3g)
                    End If

                    calculseul.signe2.Text = ":"

                End If

            End If


            ' Row 3 is filled only for a neighbour below. It pairs chiffre4h with this piece's
            ' fixed chiffre1b value of 7.
            If trh1 = 1 Then

                If operation = 1 Then

                    calculseul.chiffre5.Text = (chiffre4h)
                    calculseul.chiffre6.Text = (chiffre1b)
                    calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    ' Since chiffre1b is 7, any chiffre4h of 7 or less ends up as 7 - chiffre4h.
                    If chiffre4h > chiffre1b Then

                        calculseul.chiffre5.Text = (chiffre4h)
                        calculseul.chiffre6.Text = (chiffre1b)

                    Else

                        calculseul.chiffre5.Text = (chiffre1b)
                        calculseul.chiffre6.Text = (chiffre4h)

                    End If

                    calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul.chiffre5.Text = (chiffre4h)
                        calculseul.chiffre6.Text = (chiffre1b)
                    Else
                        calculseul.chiffre5.Text = (chiffre1b)
                        calculseul.chiffre6.Text = (chiffre4h)
                    End If

                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calculseul.chiffre5.Text = (chiffre4h)
                        calculseul.chiffre6.Text = (chiffre1b)

                    Else
                        calculseul.chiffre5.Text = (chiffre1b)
                        calculseul.chiffre6.Text = (chiffre4h)
                    End If

                    calculseul.signe3.Text = ":"

                End If

            End If

            ' Rows without a neighbour show "/" and have their result box disabled, so the form
            ' shows them as unused instead of leaving blank operands.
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

            ' When only row 1 is present, the total box is also blanked and disabled. With at
            ' least one extra row it stays editable.
            If trd1 = 0 And trh1 = 0 Then

                calculseul.total.Text = "/"
                calculseul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each used operand gets a prefix label of nombrechiffre
            ' followed by " x". m3 to m6 are set only for rows that were filled.
            If chiffremultiple = 1 Then

                calculseul.m1.Text = (nombrechiffre) & " x"
                calculseul.m2.Text = (nombrechiffre) & " x"

                If trd1 = 1 Then
                    calculseul.m3.Text = (nombrechiffre) & " x"
                    calculseul.m4.Text = (nombrechiffre) & " x"
                End If

                If trh1 = 1 Then

                    calculseul.m5.Text = (nombrechiffre) & " x"
                    calculseul.m6.Text = (nombrechiffre) & " x"
                End If

            End If

        End If

        ' Second attempt, snapping to the left of a placed piece. It runs only if no right-side
        ' snap happened on this release.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Uses the anchor's g side, which faces triangle47_1 when
                                ' triangle47_1 sits 30 pixels to its left.
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()

                                ' The target spot is anchor.Left - 30. With the anchor at Left
                                ' 200, Top 80, a drop at Left 165, Top 75 gives 165 - 170 = -5 and
                                ' -5, both within the 10-pixel box.
                                If triangle47_1.Top - ctrl.Top <= 10 And triangle47_1.Top - ctrl.Top >= -10 And (triangle47_1.Left - (ctrl.Left - 30)) <= 10 And (triangle47_1.Left - (ctrl.Left - 30)) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row 1, because
                                        ' triangle47_1's d side touches the anchor.
                                        chiffre2g = chiffreg

                                        triangle47_1.Top = ctrl.Top
                                        triangle47_1.Left = ctrl.Left - 30
                                        triangle47_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-side path. It is
                                        ' never reset in this handler.
                                        gauche = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' Looks for a second placed piece further left, on the same row, touching
            ' triangle47_1's g side.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()

                                    ' Exact match at Left - 30. For example, triangle47_1 at Left
                                    ' 170 looks for a neighbour at Left 140.
                                    If (triangle47_1.Left - 30) = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then

                                        ' As in the first pass, any couleur from 1 to 4 is
                                        ' accepted on a d side.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            ' chiffre3d becomes the first operand of row 2,
                                            ' against chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            ' Rejects the placement and re-enables the piece,
                                            ' because the snap above had disabled it.
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' Same downward neighbour test as in the first attempt. It reuses chiffre4h and the
            ' h-side colour rule.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()

                                    ' 53 pixels below at the same Left. A match sets trh2 and
                                    ' stores the neighbour's number in chiffre4h.
                                    If (triangle47_1.Top + 53) = ctrl3.Top And triangle47_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else

                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' Occupancy check repeated for the left-side attempt. It uses the snapped position, or
            ' the drop position if no snap happened.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' The name test again excludes triangle47_1 itself. Only another
                                ' odd-suffixed placed piece at the identical spot causes a
                                ' rejection.
                                If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then

                                    triangle47_1.Enabled = True
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    triangle47_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Builds the form for a left-side snap. Row 1 uses chiffre2g and chiffre1d, and row 2
            ' uses chiffre3d and chiffre1g, the reverse of the right-side pairing.
            If trg2 = 1 Then

                Dim calculseul As New calculseul()
                calculseul.Show()

                If operation = 1 Then

                    calculseul.chiffre1.Text = (chiffre2g)
                    calculseul.chiffre2.Text = (chiffre1d)
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2g = 2 and chiffre1d = 3 this takes the Else branch and shows 3
                    ' - 2.
                    If chiffre2g > chiffre1d Then

                        calculseul.chiffre1.Text = (chiffre2g)
                        calculseul.chiffre2.Text = (chiffre1d)
                    Else
                        calculseul.chiffre1.Text = (chiffre1d)
                        calculseul.chiffre2.Text = (chiffre2g)
                    End If

                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' As elsewhere, mul is 1 or 2 and only chooses which operand is shown first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calculseul.chiffre1.Text = (chiffre2g)
                        calculseul.chiffre2.Text = (chiffre1d)
                    Else
                        calculseul.chiffre1.Text = (chiffre1d)
                        calculseul.chiffre2.Text = (chiffre2g)
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calculseul.chiffre1.Text = (chiffre2g)
                        calculseul.chiffre2.Text = (chiffre1d)
                    Else
                        calculseul.chiffre1.Text = (chiffre1d)
                        calculseul.chiffre2.Text = (chiffre2g)
                    End If

                    calculseul.signe1.Text = ":"

                End If

                ' Row 2 appears only if a piece was found further left. Its operands are chiffre3d
                ' and this piece's g value, 2.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calculseul.chiffre3.Text = (chiffre3d)
                        calculseul.chiffre4.Text = (chiffre1g)
                        calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        ' With chiffre3d = 1 and chiffre1g = 2 the row reads 2 - 1.
                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = (chiffre3d)
                            calculseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculseul.chiffre3.Text = (chiffre1g)
                            calculseul.chiffre4.Text = (chiffre3d)
                        End If

                        calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = (chiffre3d)
                            calculseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculseul.chiffre3.Text = (chiffre1g)
                            calculseul.chiffre4.Text = (chiffre3d)
                        End If

                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = (chiffre3d)
                            calculseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculseul.chiffre3.Text = (chiffre1g)
                            calculseul.chiffre4.Text = (chiffre3d)
                        End If

                        calculseul.signe2.Text = ":"

                    End If

                End If

                ' Row 3 for a neighbour below works the same way as in the right-side path and
                ' uses trh2.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calculseul.chiffre5.Text = (chiffre4h)
                        calculseul.chiffre6.Text = (chiffre1b)
                        calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculseul.chiffre5.Text = (chiffre4h)
                            calculseul.chiffre6.Text = (chiffre1b)

                        Else

                            calculseul.chiffre5.Text = (chiffre1b)
                            calculseul.chiffre6.Text = (chiffre4h)

                        End If

                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul.chiffre5.Text = (chiffre4h)
                            calculseul.chiffre6.Text = (chiffre1b)
                        Else
                            calculseul.chiffre5.Text = (chiffre1b)
                            calculseul.chiffre6.Text = (chiffre4h)
                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculseul.chiffre5.Text = (chiffre4h)
                            calculseul.chiffre6.Text = (chiffre1b)

                        Else
                            calculseul.chiffre5.Text = (chiffre1b)
                            calculseul.chiffre6.Text = (chiffre4h)
                        End If

                        calculseul.signe3.Text = ":"

                    End If

                End If


                ' Blanks the rows for which trd2 or trh2 stayed 0.
                If trd2 = 0 Then

                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If

                ' The total box is disabled only when neither extra neighbour was found.
                If trd2 = 0 And trh2 = 0 Then

                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False

                End If

                ' Prefix labels follow the same rule as in the first path, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then

                    calculseul.m1.Text = (nombrechiffre) & " x"
                    calculseul.m2.Text = (nombrechiffre) & " x"

                    If trd2 = 1 Then
                        calculseul.m3.Text = (nombrechiffre) & " x"
                        calculseul.m4.Text = (nombrechiffre) & " x"
                    End If

                    If trh2 = 1 Then

                        calculseul.m5.Text = (nombrechiffre) & " x"
                        calculseul.m6.Text = (nombrechiffre) & " x"
                    End If

                End If

            End If

        End If

        ' Third attempt, snapping above a placed piece. It runs only when neither horizontal snap
        ' happened.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Uses the anchor's h side, the side a piece resting on top would
                                ' touch.
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()

                                ' The target Top is anchor.Top - 53. With the anchor at Top 200, a
                                ' drop at Top 150 gives 150 - 200 + 53 = 3. That is within range,
                                ' so it snaps to Top 147. Left must be within 10 pixels of the
                                ' anchor's own Left.
                                If triangle47_1.Top - ctrl.Top + 53 <= 10 And triangle47_1.Top - ctrl.Top + 53 >= -10 And (triangle47_1.Left - ctrl.Left) <= 10 And (triangle47_1.Left - ctrl.Left) >= -10 Then

                                    ' Only couleur 1 or 4 is accepted on an h side, the same rule
                                    ' as the downward neighbour checks.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row 1, because the
                                        ' piece's b value faces the anchor below it.
                                        chiffre2h = chiffreh

                                        triangle47_1.Top = ctrl.Top - 53
                                        triangle47_1.Left = ctrl.Left
                                        triangle47_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' After a vertical snap, this looks for a placed piece 30 pixels to the left on the
            ' new row.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()

                                    ' A d side is checked here, accepting couleur 1 to 4, and the
                                    ' number is stored in chiffre3d for row 2.
                                    If (triangle47_1.Left - 30) = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            ' Undoes the vertical snap and re-enables the piece
                                            ' before leaving.
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' Looks for a placed piece 30 pixels to the right on the same row, using its g side.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()

                                    ' Exact match at Left + 30 and the same Top. couleur must be 2
                                    ' or 4, and the number goes into chiffre3g.
                                    If (triangle47_1.Left + 30) = ctrl3.Left And triangle47_1.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            ' The rejection is the same as in the other neighbour
                                            ' checks: the piece goes back to triangle47_2's
                                            ' position and is enabled again.
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' Occupancy check for the vertical attempt, after all neighbour checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' As before, a different disabled odd piece at the exact Top and
                                ' Left makes triangle47_1 go back to triangle47_2's position.
                                If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then

                                    triangle47_1.Enabled = True
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    triangle47_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Builds the form for a vertical snap. Row 1 pairs the anchor's chiffre2h with
            ' chiffre1b.
            If trg3 = 1 Then

                Dim calculseul As New calculseul()
                calculseul.Show()

                If operation = 1 Then

                    calculseul.chiffre1.Text = (chiffre2h)
                    calculseul.chiffre2.Text = (chiffre1b)
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2h = 9 and chiffre1b = 7 the row reads 9 - 7. With chiffre2h = 4
                    ' it reads 7 - 4.
                    If chiffre2h > chiffre1b Then

                        calculseul.chiffre1.Text = (chiffre2h)
                        calculseul.chiffre2.Text = (chiffre1b)
                    Else
                        calculseul.chiffre1.Text = (chiffre1b)
                        calculseul.chiffre2.Text = (chiffre2h)
                    End If

                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' The operand order for multiplication is drawn at random here too.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calculseul.chiffre1.Text = (chiffre2h)
                        calculseul.chiffre2.Text = (chiffre1b)
                    Else
                        calculseul.chiffre1.Text = (chiffre1b)
                        calculseul.chiffre2.Text = (chiffre2h)
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calculseul.chiffre1.Text = (chiffre2h)
                        calculseul.chiffre2.Text = (chiffre1b)
                    Else
                        calculseul.chiffre1.Text = (chiffre1b)
                        calculseul.chiffre2.Text = (chiffre2h)
                    End If

                    calculseul.signe1.Text = ":"

                End If

                ' Row 2 uses chiffre3d against chiffre1g, with the same four layouts as the other
                ' paths.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calculseul.chiffre3.Text = (chiffre3d)
                        calculseul.chiffre4.Text = (chiffre1g)
                        calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        ' Subtraction again places the larger value first.
                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = (chiffre3d)
                            calculseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculseul.chiffre3.Text = (chiffre1g)
                            calculseul.chiffre4.Text = (chiffre3d)
                        End If

                        calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = (chiffre3d)
                            calculseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculseul.chiffre3.Text = (chiffre1g)
                            calculseul.chiffre4.Text = (chiffre3d)
                        End If

                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = (chiffre3d)
                            calculseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculseul.chiffre3.Text = (chiffre1g)
                            calculseul.chiffre4.Text = (chiffre3d)
                        End If

                        calculseul.signe2.Text = ":"

                    End If

                End If

                ' Row 3 is keyed on trh3 and uses the shared chiffre4h and chiffre1b values.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calculseul.chiffre5.Text = (chiffre4h)
                        calculseul.chiffre6.Text = (chiffre1b)
                        calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculseul.chiffre5.Text = (chiffre4h)
                            calculseul.chiffre6.Text = (chiffre1b)

                        Else

                            calculseul.chiffre5.Text = (chiffre1b)
                            calculseul.chiffre6.Text = (chiffre4h)

                        End If

                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul.chiffre5.Text = (chiffre4h)
                            calculseul.chiffre6.Text = (chiffre1b)
                        Else
                            calculseul.chiffre5.Text = (chiffre1b)
                            calculseul.chiffre6.Text = (chiffre4h)
                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculseul.chiffre5.Text = (chiffre4h)
                            calculseul.chiffre6.Text = (chiffre1b)

                        Else
                            calculseul.chiffre5.Text = (chiffre1b)
                            calculseul.chiffre6.Text = (chiffre4h)
                        End If

                        calculseul.signe3.Text = ":"

                    End If

                End If

                ' Rows with no neighbour are shown as "/" and their result boxes are disabled.
                If trd3 = 0 Then

                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If

                ' Blanks the total only when neither trd3 nor trh3 is set.
                If trd3 = 0 And trh3 = 0 Then

                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False

                End If

                ' Prefix labels are added per filled row when chiffremultiple is 1.
                If chiffremultiple = 1 Then

                    calculseul.m1.Text = (nombrechiffre) & " x"
                    calculseul.m2.Text = (nombrechiffre) & " x"

                    If trd3 = 1 Then
                        calculseul.m3.Text = (nombrechiffre) & " x"
                        calculseul.m4.Text = (nombrechiffre) & " x"
                    End If

                    If trh3 = 1 Then

                        calculseul.m5.Text = (nombrechiffre) & " x"
                        calculseul.m6.Text = (nombrechiffre) & " x"
                    End If

                End If

            End If

        End If

        ' Reached only when no check rejected the drop. One successful snap counts once, whatever
        ' the number of neighbours, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)

        End If

        ' No snap on any side means the drop matched nothing, so triangle47_1 returns to
        ' triangle47_2's position. Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_1.Top = triangle47_2.Top
            triangle47_1.Left = triangle47_2.Left
        End If


    End Sub

End Class
