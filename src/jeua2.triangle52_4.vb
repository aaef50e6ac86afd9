Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button carries the ActiveX mouse-button code: 2 is treated as the right button and 1 as
    ''' the left, and any other code falls through to the same drop checks as the left button.
    ''' </summary>
    Private Sub triangle52_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_4.MouseUpEvent
        ' Three window variables exist, one per placement attempt, but at most one window is
        ' created per drop because the second and third attempts run only when the earlier ones
        ' found no anchor.
        Dim newcalculseul As calculseul
        Dim newcalculseul2 As calculseul
        Dim newcalculseul3 As calculseul

        ' The right button swaps this piece for triangle52_5 and brings that one to the front. The
        ' drop checks below do not run for this piece.
        If e.button = 2 Then
            triangle52_4.Visible = False
            triangle52_5.Visible = True
            triangle52_5.BringToFront()
            ' Leaving here skips the flag reset below, so the trg, trd and trh values from the
            ' previous drop stay as they were.
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown; a release with another non-right code
            ' keeps it set yet still runs the placement checks.
            _mouseDown = False
        End If

        ' These flags live outside this method, so they are reset on every drop; otherwise a
        ' neighbour found on an earlier drop would still appear as a row in the exercise window.
        ' trg1 to trg3 mark which anchor attempt succeeded, trd and trh the extra neighbours found
        ' for it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge numbers: 4 for the left edge (g), 2 for the right edge (d) and 6
        ' for the edge matched against the bottom (b) entry of a piece 53 pixels above. They are
        ' rewritten on each drop because the exercise rows below read these shared variables.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1h = 6

        ' First attempt: anchor to the right of a placed piece. Candidates are triangle1_1 to
        ' triangle61_5 with odd suffixes only (1, 3, 5), 183 names in all, and each name is looked
        ' up by scanning every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count as anchors, the same state this piece takes
                        ' when it snaps below. The piece must also be above socle1.Top minus
                        ' triangle1_1.Height: with socle1.Top 500 and a height of 53 its Top must
                        ' be under 447.
                        If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle", so for
                            ' triangle12_3 the key is coul12_3d; the final letter picks the
                            ' anchor's edge entry, here the one facing this piece.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle is called for every disabled candidate, even when
                            ' the position test that follows fails, and its result is read from
                            ' couleur.
                            couleur_triangle()

                            ' Tolerance test: the target spot is the anchor's Top and its Left
                            ' plus 30, and both differences must lie in -10..10. Example: an
                            ' anchor at Top 200, Left 300 gives target (200, 330); a drop at Top
                            ' 205, Left 338 differs by 5 and 8 and snaps.
                            If (triangle52_4.Top - ctrl.Top <= 10 And triangle52_4.Top - ctrl.Top >= -10 And triangle52_4.Left - (ctrl.Left + 30) <= 10 And triangle52_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only edge codes 3 or 4 accept a piece on this side. Any other
                                ' code rejects the drop at once, even if another candidate later
                                ' in the scan would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage takes the same coul key through chiffre and hands
                                    ' back the anchor's right-edge number through chiffred, saved
                                    ' as chiffre2d for the first exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap goes to the exact offset because the neighbour and
                                    ' overlap checks below compare positions with strict equality,
                                    ' not the 10-pixel tolerance.
                                    triangle52_4.Top = ctrl.Top
                                    triangle52_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state these
                                    ' loops test on candidates.
                                    triangle52_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the piece at triangle52_1's position and
                                    ' leaves the method, so no window opens and the counter stays
                                    ' unchanged.
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' After a first-attempt snap, look for a placed piece exactly 30 pixels to the right at
        ' the same Top, read through its left-edge (g) entry.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If triangle52_4.Left + 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                    ' Every code from 1 to 4 is accepted on this edge; only
                                    ' another value triggers the reset.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second exercise row, paired with
                                        ' this piece's right-edge number chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This reset also re-enables the piece, so it counts as
                                        ' unplaced again after having been snapped and disabled
                                        ' above.
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        triangle52_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2

                Next d
            Next c
        End If

        'MHU+4

        If trg1 = 1 Then


            ' Third check after a first-attempt snap: a placed piece exactly 53 pixels above at
            ' the same Left, accepted only with bottom-edge (b) code 1 or 4.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                If triangle52_4.Top - 53 = ctrl3.Top And triangle52_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b becomes the third exercise row, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        triangle52_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        'ray56_1
        '1ere rangée PS
        For h = 1 To 61 Step 1
            ' Overlap check over the even-suffixed names (2, 4, 6): a placed piece at exactly this
            ' piece's Top and Left means the spot is already filled. The name test keeps
            ' triangle52_4 from matching itself. The check also runs when no anchor was found, and
            ' then it uses the released position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4") Then
                                ' Enabled is set to True both before and after the move, leaving
                                ' the piece unplaced; Exit Sub skips the window and the counter
                                ' even if an anchor had matched.
                                triangle52_4.Enabled = True
                                triangle52_4.Top = triangle52_1.Top
                                triangle52_4.Left = triangle52_1.Left
                                triangle52_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i

        Next h

        'affichage

        If trg1 = 1 Then
            ' A successful first attempt opens one exercise window. Its first row pairs the
            ' anchor's right-edge number with this piece's left-edge number 4.
            newcalculseul = New calculseul
            newcalculseul.Show()

            ' operation selects the operator: 1 is addition in fixed order, 2 subtraction and 4
            ' division with the larger number first, and 3 multiplication in random order.
            If operation = 1 Then
                newcalculseul.chiffre1.Text = chiffre2d
                newcalculseul.chiffre2.Text = chiffre1g
                newcalculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the shown difference non-negative: with 5
                ' and 4 the row reads 5 - 4. Equal values take the Else branch, which shows the
                ' same two numbers.
                If chiffre2d > chiffre1g Then
                    newcalculseul.chiffre1.Text = chiffre2d
                    newcalculseul.chiffre2.Text = chiffre1g
                Else
                    newcalculseul.chiffre1.Text = chiffre1g
                    newcalculseul.chiffre2.Text = chiffre2d
                End If

                newcalculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Since Rnd returns a value in [0,
                ' 1), Int(2 * Rnd() + 1) yields 1 or 2, so each operand order is picked about half
                ' the time.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    newcalculseul.chiffre1.Text = chiffre2d
                    newcalculseul.chiffre2.Text = chiffre1g
                Else
                    newcalculseul.chiffre1.Text = chiffre1g
                    newcalculseul.chiffre2.Text = chiffre2d
                End If

                newcalculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so with 6 and 2 the row reads 6 : 2.
                If chiffre2d > chiffre1g Then
                    newcalculseul.chiffre1.Text = chiffre2d
                    newcalculseul.chiffre2.Text = chiffre1g
                Else
                    newcalculseul.chiffre1.Text = chiffre1g
                    newcalculseul.chiffre2.Text = chiffre2d
                End If

                newcalculseul.signe1.Text = ":"

            End If

            'affichage seul
            If trd1 = 1 Then

                ' The second row exists only when the right-hand neighbour was found; it pairs
                ' that neighbour's left-edge number with this piece's right-edge number 2.
                If operation = 1 Then

                    newcalculseul.chiffre3.Text = chiffre3g
                    newcalculseul.chiffre4.Text = chiffre1d

                    newcalculseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        newcalculseul.chiffre3.Text = chiffre3g
                        newcalculseul.chiffre4.Text = chiffre1d
                    Else
                        newcalculseul.chiffre3.Text = chiffre1d
                        newcalculseul.chiffre4.Text = chiffre3g
                    End If
                    newcalculseul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newcalculseul.chiffre3.Text = chiffre3g
                        newcalculseul.chiffre4.Text = chiffre1d
                    Else
                        newcalculseul.chiffre3.Text = chiffre1d
                        newcalculseul.chiffre4.Text = chiffre3g
                    End If
                    newcalculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        newcalculseul.chiffre3.Text = chiffre3g
                        newcalculseul.chiffre4.Text = chiffre1d
                    Else
                        newcalculseul.chiffre3.Text = chiffre1d
                        newcalculseul.chiffre4.Text = chiffre3g
                    End If
                    newcalculseul.signe2.Text = ":"

                End If

            End If


            ' The third row uses the neighbour above, pairing its bottom-edge number with this
            ' piece's number 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    newcalculseul.chiffre5.Text = chiffre4b
                    newcalculseul.chiffre6.Text = chiffre1h

                    newcalculseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        newcalculseul.chiffre5.Text = chiffre4b
                        newcalculseul.chiffre6.Text = chiffre1h
                    Else
                        newcalculseul.chiffre5.Text = chiffre1h
                        newcalculseul.chiffre6.Text = chiffre4b
                    End If
                    newcalculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newcalculseul.chiffre5.Text = chiffre4b
                        newcalculseul.chiffre6.Text = chiffre1h
                    Else
                        newcalculseul.chiffre5.Text = chiffre1h
                        newcalculseul.chiffre6.Text = chiffre4b
                    End If
                    newcalculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        newcalculseul.chiffre5.Text = chiffre4b
                        newcalculseul.chiffre6.Text = chiffre1h
                    Else
                        newcalculseul.chiffre5.Text = chiffre1h
                        newcalculseul.chiffre6.Text = chiffre4b
                    End If
                    newcalculseul.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in both operands and in its result box, and that
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                newcalculseul.chiffre3.Text = "/"
                newcalculseul.chiffre4.Text = "/"
                newcalculseul.resultat2.Text = "/"
                newcalculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                newcalculseul.chiffre5.Text = "/"
                newcalculseul.chiffre6.Text = "/"
                newcalculseul.resultat3.Text = "/"
                newcalculseul.resultat3.Enabled = False
            End If
            ' When only the first row is in use, the total field is also blanked with "/" and
            ' disabled.
            If trd1 = 0 And trh1 = 0 Then
                newcalculseul.total.Text = "/"
                newcalculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of every filled row gets nombrechiffre
            ' followed by " x"; the labels of rows showing "/" are left as they were.
            If chiffremultiple = 1 Then
                newcalculseul.m1.Text = nombrechiffre.ToString + " x"
                newcalculseul.m2.Text = nombrechiffre.ToString + " x"
                If trd1 = 1 Then
                    newcalculseul.m3.Text = nombrechiffre.ToString + " x"
                    newcalculseul.m4.Text = nombrechiffre.ToString + " x"
                End If
                If trh1 = 1 Then
                    newcalculseul.m5.Text = nombrechiffre.ToString + " x"
                    newcalculseul.m6.Text = nombrechiffre.ToString + " x"
                End If
            End If

        End If

        ' Second attempt, tried only when no first-attempt anchor was found: anchor on the left
        ' side of a placed piece, so this piece ends up 30 pixels left of it.
        If trg1 = 0 Then

            'MHU-4
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The height limit is the same as in the first attempt, but the key
                            ' now uses the anchor's left-edge (g) entry, the edge facing this
                            ' piece.
                            If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The target spot is the anchor's Left minus 30 at its Top. With
                                ' an anchor at Left 300 the target is 270, and a drop at Left 262
                                ' differs by -8 and snaps.
                                If (triangle52_4.Top - ctrl.Top <= 10 And triangle52_4.Top - ctrl.Top >= -10 And triangle52_4.Left - (ctrl.Left - 30) <= 10 And triangle52_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' All codes 1 to 4 are accepted on this edge, unlike the first
                                    ' attempt's right-edge test, which needs 3 or 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_4.Top = ctrl.Top
                                        triangle52_4.Left = ctrl.Left - 30
                                        triangle52_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Once the piece is anchored on its right, it looks for a placed piece exactly 30
            ' pixels to its left, read through that piece's right-edge (d) entry, which must be 3
            ' or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle52_4.Left - 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            ' chiffre3d is paired with this piece's left-edge
                                            ' number 4 in the second row.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c
            End If

            'MHU-4
            If trg2 = 1 Then

                ' The piece above, 53 pixels up at the same Left, is checked exactly as in the
                ' first attempt and fills chiffre4b.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If triangle52_4.Top - 53 = ctrl3.Top And triangle52_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            'ray56 2nd
            '1ere rangée PS
            For h = 1 To 61 Step 1
                ' This is the same overlap check as before; after a second-attempt snap it
                ' compares the snapped position, otherwise the released position again.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4") Then
                                    triangle52_4.Enabled = True
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    triangle52_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i

            Next h

            'affichage
            If trg2 = 1 Then
                ' For a left-side snap, the first row pairs the anchor's left-edge number
                ' chiffre2g with this piece's right-edge number 2.
                newcalculseul2 = New calculseul
                newcalculseul2.Show()

                If operation = 1 Then
                    newcalculseul2.chiffre1.Text = chiffre2g
                    newcalculseul2.chiffre2.Text = chiffre1d
                    newcalculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        newcalculseul2.chiffre1.Text = chiffre2g
                        newcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        newcalculseul2.chiffre1.Text = chiffre1d
                        newcalculseul2.chiffre2.Text = chiffre2g
                    End If

                    newcalculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newcalculseul2.chiffre1.Text = chiffre2g
                        newcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        newcalculseul2.chiffre1.Text = chiffre1d
                        newcalculseul2.chiffre2.Text = chiffre2g
                    End If

                    newcalculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        newcalculseul2.chiffre1.Text = chiffre2g
                        newcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        newcalculseul2.chiffre1.Text = chiffre1d
                        newcalculseul2.chiffre2.Text = chiffre2g



                    End If

                    newcalculseul2.signe1.Text = ":"

                End If

                ' Row two pairs the left neighbour's right-edge number with this piece's left-edge
                ' number 4.
                If trd2 = 1 Then
                    If operation = 1 Then
                        newcalculseul2.chiffre3.Text = chiffre3d
                        newcalculseul2.chiffre4.Text = chiffre1g

                        newcalculseul2.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            newcalculseul2.chiffre3.Text = chiffre3d
                            newcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul2.chiffre3.Text = chiffre1g
                            newcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        newcalculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newcalculseul2.chiffre3.Text = chiffre3d
                            newcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul2.chiffre3.Text = chiffre1g
                            newcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        newcalculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            newcalculseul2.chiffre3.Text = chiffre3d
                            newcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul2.chiffre3.Text = chiffre1g
                            newcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        newcalculseul2.signe2.Text = ":"


                    End If

                End If

                ' Row three pairs chiffre4b, taken from the piece above, with 6.
                If trh2 = 1 Then
                    If operation = 1 Then
                        newcalculseul2.chiffre5.Text = chiffre4b
                        newcalculseul2.chiffre6.Text = chiffre1h
                        newcalculseul2.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            newcalculseul2.chiffre5.Text = chiffre4b
                            newcalculseul2.chiffre6.Text = chiffre1h
                        Else
                            newcalculseul2.chiffre5.Text = chiffre1h
                            newcalculseul2.chiffre6.Text = chiffre4b
                        End If
                        newcalculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newcalculseul2.chiffre5.Text = chiffre4b
                            newcalculseul2.chiffre6.Text = chiffre1h
                        Else
                            newcalculseul2.chiffre5.Text = chiffre1h
                            newcalculseul2.chiffre6.Text = chiffre4b
                        End If
                        newcalculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            newcalculseul2.chiffre5.Text = chiffre4b
                            newcalculseul2.chiffre6.Text = chiffre1h
                        Else
                            newcalculseul2.chiffre5.Text = chiffre1h
                            newcalculseul2.chiffre6.Text = chiffre4b
                        End If
                        newcalculseul2.signe3.Text = ":"

                    End If
                End If
                ' Placeholders are handled as in the first window: missing rows show "/" and have
                ' their result box disabled.
                If trd2 = 0 Then
                    newcalculseul2.chiffre3.Text = "/"
                    newcalculseul2.chiffre4.Text = "/"
                    newcalculseul2.resultat2.Text = "/"
                    newcalculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    newcalculseul2.chiffre5.Text = "/"
                    newcalculseul2.chiffre6.Text = "/"
                    newcalculseul2.resultat3.Text = "/"
                    newcalculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    newcalculseul2.total.Text = "/"
                    newcalculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    newcalculseul2.m1.Text = nombrechiffre.ToString + " x"
                    newcalculseul2.m2.Text = nombrechiffre.ToString + " x"
                    If trd2 = 1 Then
                        newcalculseul2.m3.Text = nombrechiffre.ToString + " x"
                        newcalculseul2.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh2 = 1 Then
                        newcalculseul2.m5.Text = nombrechiffre.ToString + " x"
                        newcalculseul2.m6.Text = nombrechiffre.ToString + " x"
                    End If

                End If

            End If
        End If

        ' Third attempt, tried only when neither side anchor was found: the piece goes 53 pixels
        ' below a placed piece at the same Left, matched through that piece's bottom-edge (b)
        ' entry.
        If trg1 = 0 And trg2 = 0 Then


            'MHU-4
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The height limit is checked against the released Top before any
                            ' shift, so the piece must be dropped above the socle line even though
                            ' it will be moved 53 pixels down.
                            If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' The target is 53 pixels below the anchor. With the anchor at Top
                                ' 200, a drop at Top 260 gives 260 - 200 - 53 = 7, which is inside
                                ' the tolerance, and the Left values must also be within 10 of
                                ' each other.
                                If (triangle52_4.Top - ctrl.Top - 53 <= 10 And triangle52_4.Top - ctrl.Top - 53 >= -10 And triangle52_4.Left - ctrl.Left <= 10 And triangle52_4.Left - ctrl.Left >= -10) Then
                                    ' Only bottom-edge codes 1 or 4 are accepted; any other code
                                    ' sends the piece back without re-enabling it.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle52_4.Top = ctrl.Top + 53
                                        triangle52_4.Left = ctrl.Left
                                        triangle52_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' With the piece hanging below an anchor, its side neighbours are checked, first a
            ' placed piece exactly 30 pixels to the left through its right-edge entry.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle52_4.Left - 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c
            End If

            'MHU-4
            If trg3 = 1 Then

                ' Then a placed piece 30 pixels to the right is checked through its left-edge
                ' entry, accepting any code 1 to 4, and its number goes into chiffre4g.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle52_4.Left + 30 = ctrl3.Left And triangle52_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' In this attempt the third row holds the right
                                            ' neighbour rather than a piece above, because the
                                            ' anchor above already supplies the first row.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            'ray56 3é-me rangée après MHU-4'1ere rangée PS
            For h = 1 To 61 Step 1
                ' The overlap check for the third attempt runs even if that attempt also failed.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And ctrl4.Name <> "triangle52_4") Then
                                    triangle52_4.Enabled = True
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    triangle52_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i

            Next h

            'affichage
            If trg3 = 1 Then
                ' The first row pairs the anchor's bottom-edge number with this piece's number 6.
                newcalculseul3 = New calculseul
                newcalculseul3.Show()

                If operation = 1 Then
                    newcalculseul3.chiffre1.Text = chiffre2b
                    newcalculseul3.chiffre2.Text = chiffre1h
                    newcalculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        newcalculseul3.chiffre1.Text = chiffre2b
                        newcalculseul3.chiffre2.Text = chiffre1h
                    Else
                        newcalculseul3.chiffre1.Text = chiffre1h
                        newcalculseul3.chiffre2.Text = chiffre2b
                    End If
                    newcalculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newcalculseul3.chiffre1.Text = chiffre2b
                        newcalculseul3.chiffre2.Text = chiffre1h
                    Else
                        newcalculseul3.chiffre1.Text = chiffre1h
                        newcalculseul3.chiffre2.Text = chiffre2b
                    End If
                    newcalculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        newcalculseul3.chiffre1.Text = chiffre2b
                        newcalculseul3.chiffre2.Text = chiffre1h
                    Else
                        newcalculseul3.chiffre1.Text = chiffre1h
                        newcalculseul3.chiffre2.Text = chiffre2b
                    End If
                    newcalculseul3.signe1.Text = ":"
                End If

                ' Row two pairs the left neighbour's right-edge number with this piece's left-edge
                ' number 4.
                If trd3 = 1 Then


                    If operation = 1 Then

                        newcalculseul3.chiffre3.Text = chiffre3d
                        newcalculseul3.chiffre4.Text = chiffre1g
                        newcalculseul3.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            newcalculseul3.chiffre3.Text = chiffre3d
                            newcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul3.chiffre3.Text = chiffre1g
                            newcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        newcalculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newcalculseul3.chiffre3.Text = chiffre3d
                            newcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul3.chiffre3.Text = chiffre1g
                            newcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        newcalculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            newcalculseul3.chiffre3.Text = chiffre3d
                            newcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul3.chiffre3.Text = chiffre1g
                            newcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        newcalculseul3.signe2.Text = ":"
                    End If
                End If

                ' Row three pairs the right neighbour's left-edge number with this piece's
                ' right-edge number 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        newcalculseul3.chiffre5.Text = chiffre4g
                        newcalculseul3.chiffre6.Text = chiffre1d
                        newcalculseul3.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            newcalculseul3.chiffre5.Text = chiffre4g
                            newcalculseul3.chiffre6.Text = chiffre1d
                        Else
                            newcalculseul3.chiffre5.Text = chiffre1d
                            newcalculseul3.chiffre6.Text = chiffre4g
                        End If
                        newcalculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newcalculseul3.chiffre5.Text = chiffre4g
                            newcalculseul3.chiffre6.Text = chiffre1d
                        Else
                            newcalculseul3.chiffre5.Text = chiffre1d
                            newcalculseul3.chiffre6.Text = chiffre4g
                        End If
                        newcalculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            newcalculseul3.chiffre5.Text = chiffre4g
                            newcalculseul3.chiffre6.Text = chiffre1d
                        Else
                            newcalculseul3.chiffre5.Text = chiffre1d
                            newcalculseul3.chiffre6.Text = chiffre4g
                        End If
                        newcalculseul3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    newcalculseul3.chiffre3.Text = "/"
                    newcalculseul3.chiffre4.Text = "/"
                    newcalculseul3.resultat2.Text = "/"
                    newcalculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    newcalculseul3.chiffre5.Text = "/"
                    newcalculseul3.chiffre6.Text = "/"
                    newcalculseul3.resultat3.Text = "/"
                    newcalculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    newcalculseul3.total.Text = "/"
                    newcalculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    newcalculseul3.m1.Text = nombrechiffre.ToString + " x"
                    newcalculseul3.m2.Text = nombrechiffre.ToString + " x"
                    If trd3 = 1 Then
                        newcalculseul3.m3.Text = nombrechiffre.ToString + " x"
                        newcalculseul3.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh3 = 1 Then
                        newcalculseul3.m5.Text = nombrechiffre.ToString + " x"
                        newcalculseul3.m6.Text = nombrechiffre.ToString + " x"
                    End If
                End If
            End If
        End If
        ' When no attempt found an anchor, the piece returns to triangle52_1's position; Enabled
        ' is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_4.Top = triangle52_1.Top
            triangle52_4.Left = triangle52_1.Left


        End If

        ' A successful placement counts once per drop. At most one of the three flags can be 1,
        ' because the later attempts run only while the earlier flags stay 0.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

    End Sub

End Class
