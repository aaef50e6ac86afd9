' Handles the release of a draggable triangle piece over the board in Panel1, where placed pieces
' are the disabled controls named triangleN_M. On any release except a right click, the piece is
' tried against placed pieces in three ways, in order: to the right of one, to the left of one,
' then below one. It snaps into place only if the touching edge's colour code fits, and the other
' two edges are then checked at exact coordinates. A colour mismatch or an occupied spot sends the
' piece back to triangle38_1's position and ends the handler. A successful placement opens a
' calculseul form with one arithmetic row per matched edge and raises the placement counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The flags trg1..trh3 and the chiffre values are not declared here, so they live outside this
    ''' method and keep their values between calls; the flags are reset below before each attempt.
    ''' The three placement attempts run in fixed priority: the left-of-piece match (trg1) is tried
    ''' first, the right-of-piece match (trg2) only when it failed, and the below-a-piece match
    ''' (trg3) only when both failed, so at most one primary match leads to a calculseul form.
    ''' </summary>
    Private Sub triangle38_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_4.MouseUpEvent
        ' A right-button release does not place anything: it swaps this piece for triangle38_5 at
        ' that control's own position and leaves all flags and counters untouched.
        If e.button = 2 Then
            triangle38_4.Visible = False
            triangle38_5.Visible = True
            triangle38_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag state; a release with any other button code except
        ' 2 still runs the placement logic below without clearing _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine match flags start at 0 so values from an earlier drop cannot open a form or
        ' raise the counter for this one; the t?1, t?2 and t?3 groups belong to the first, second
        ' and third attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers printed on this piece's three edges; each becomes the partner operand of
        ' whatever number the touching neighbour edge carries, for example chiffre1g pairs with
        ' the neighbour's d edge when this piece sits to its right.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 8

        ' First attempt: look for a placed piece whose right side this piece was dropped against.
        ' Only odd suffixes 1, 3 and 5 are tested as neighbours, while the occupancy scan further
        ' down uses even suffixes 2, 4 and 6. Names that have no matching control in Panel1 simply
        ' produce no match.
        For a = 1 To 61


            For b = 1 To 5 Step 2
                ' Builds names such as triangle12_3; the inner For Each compares it with every
                ' control in Panel1, so each candidate name costs a full scan of the panel.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed piece, because a
                        ' successful snap disables the piece. Placement is also refused unless the
                        ' dragged piece's Top is above socle1's Top by more than one triangle
                        ' height, which keeps drops on the base strip from snapping.
                        If ctrl.Enabled = False And triangle38_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle"; for
                            ' triangle12_3 it yields 12_3, so couleur1 becomes coul12_3d. A length
                            ' of 12 is longer than any remainder and just returns the rest of the
                            ' string.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call with couleur1 set, so the pair
                            ' acts as a lookup of the colour code of the named neighbour edge. It
                            ' runs for every placed candidate, not only the one the piece is near.
                            couleur_triangle()
                            ' Snap tolerance of ten pixels around the spot 30 pixels right of the
                            ' neighbour. Example: neighbour at Top 200, Left 100 gives target
                            ' 200,130; a drop at 205,138 differs by 5 and 8 and matches, while a
                            ' drop at Left 141 differs by 11 and does not.
                            If triangle38_4.Top - ctrl.Top <= 10 And triangle38_4.Top - ctrl.Top >= -10 And triangle38_4.Left - (ctrl.Left + 30) <= 10 And triangle38_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 3 and 4 are accepted on a neighbour's d edge; 4 is
                                ' accepted on every edge in this handler, 1 only on g edges and 2
                                ' only on b edges.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre holding the same edge name,
                                    ' and its result is read from chiffred, so the neighbour's
                                    ' right-edge number is kept as chiffre2d for the form.
                                    chiffrage()
                                    chiffre2d = chiffred

                                Else
                                    ' A wrong colour on the edge being snapped to rejects the
                                    ' drop: the piece goes to triangle38_1's position and nothing
                                    ' else in this handler runs, so no form opens and the counter
                                    ' is unchanged.
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    Exit Sub
                                End If

                                ' Snaps to the exact spot, not the drop point, so the later
                                ' neighbour checks can use exact equality; disabling the piece
                                ' marks it as placed. The loops carry on, so later candidates are
                                ' still tested against this snapped position.
                                triangle38_4.Top = ctrl.Top
                                triangle38_4.Left = ctrl.Left + 30
                                triangle38_4.Enabled = False
                                trg1 = 1

                            End If


                        End If
                    End If

                Next

            Next


        Next
        ' With the piece snapped, look for a placed piece directly to its right; there is no
        ' tolerance here because the position is already exact.
        If trg1 = 1 Then

            For c = 1 To 61


                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' This time the neighbour's g edge is the one that touches, so its
                                ' colour key ends in g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match: neighbour Left equals piece Left plus 30 and both
                                ' Tops are equal. Example: piece snapped at 200,130 needs a placed
                                ' piece at 200,160.
                                If triangle38_4.Left + 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then
                                    ' A g edge accepts colour 1 or 4. On success its number
                                    ' becomes chiffre3g and trd1 enables the second row of the
                                    ' form.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch on a secondary edge undoes the whole
                                        ' placement, including the successful snap: the piece is
                                        ' moved back and re-enabled so it can be dragged again.
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge: a placed piece directly above, whose b edge must fit; this runs whether or
        ' not the right-hand neighbour matched.
        If trg1 = 1 Then
            For f = 1 To 61


                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Pieces in vertical contact are 53 pixels apart in Top with the
                                ' same Left; piece Top 253, Left 130 needs a neighbour at 200,130.
                                If triangle38_4.Top - 53 = ctrl3.Top And triangle38_4.Left = ctrl3.Left Then
                                    ' A b edge accepts colour 2 or 4; its number is kept as
                                    ' chiffre4b and trh1 enables the third row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Occupancy check over even-suffixed controls: a placed one sitting at exactly the piece's
        ' coordinates means the spot is taken. This runs even when no snap happened, and it comes
        ' before any form is opened.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from colliding with itself, since it
                            ' is disabled after a snap and has an even suffix. On a hit the piece
                            ' is re-enabled and sent back, and the flags already set to 1 have no
                            ' further effect because the handler exits.
                            If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                                triangle38_4.Enabled = True

                                triangle38_4.Top = triangle38_1.Top
                                triangle38_4.Left = triangle38_1.Left

                                triangle38_4.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next


        Next

        ' Opens one calculseul form for the placement; row 1 always holds the snapped edge, rows 2
        ' and 3 only the edges whose flags are set. Controls are filled after Show, so the form is
        ' visible before its fields are set.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            ' operation selects the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division shown with a colon. Any other value leaves operands and sign empty,
            ' although the blank and multiple handling below still runs.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the value that compares greater goes first; with chiffre2d 3
                    ' and chiffre1g 4 the test fails and the row reads 4 - 3.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Reseeds the generator from the timer before drawing the operand order,
                        ' which is done again before each multiplication row.
                        Randomize()

                        ' Rnd is in [0,1), so 2*Rnd+1 lies in [1,3) and Int gives 1 or 2: Rnd 0.3
                        ' gives 1.6 and 1, Rnd 0.8 gives 2.6 and 2. The operand order of a product
                        ' is picked at random.
                        mul = Int((2 - 1 + 1) * Rnd + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"

                    Else
                        If operation = 4 Then
                            ' Division uses the same ordering as subtraction, larger first, so the
                            ' dividend is never the smaller operand.
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"

                        End If
                    End If
                End If
            End If
            ' Second row pairs the right-hand neighbour's g number with this piece's d number,
            ' using the same per-operation ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()

                            mul = Int((2 - 1 + 1) * Rnd + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"

                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Third row pairs the upper neighbour's b number with this piece's h number, again
            ' with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()

                            mul = Int((2 - 1 + 1) * Rnd + 1)
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "x"

                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' A missing right-hand neighbour blanks row 2 with slashes and disables its answer
            ' box, so only existing rows take input.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            ' Likewise a missing upper neighbour blanks and disables row 3.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' With only the first row present the total box is blanked and disabled; one row
            ' present besides row 1 keeps it enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1 each shown operand gets the prefix label nombrechiffre
            ' followed by x; labels of blanked rows are left untouched.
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
        ' Second attempt, reached only when the first found no match: the piece is tried against
        ' the left side of a placed piece.
        If trg1 = 0 Then

            For a = 1 To 61


                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ten-pixel tolerance but around the spot 30 pixels left of
                                ' the neighbour; neighbour at 200,100 targets 200,70, so a drop at
                                ' 195,62 matches.
                                If triangle38_4.Top - ctrl.Top <= 10 And triangle38_4.Top - ctrl.Top >= -10 And triangle38_4.Left - (ctrl.Left - 30) <= 10 And triangle38_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the neighbour's g edge touches, so colour 1 or 4 is
                                    ' required, and its number is chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_4.Top = ctrl.Top
                                        triangle38_4.Left = ctrl.Left - 30
                                        triangle38_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt and is not read
                                        ' in this handler; it is not reset here either.
                                        gauche = 1
                                    Else
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        ' As in the first attempt, the first wrong-colour edge in
                                        ' tolerance ends the handler with the piece sent back.
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next
            ' With the piece snapped to the left of a neighbour, look for another placed piece
            ' exactly 30 pixels to its left.
            If trg2 = 1 Then
                For c = 1 To 61


                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact test mirrors the first attempt: neighbour Left equals
                                    ' piece Left minus 30, same Top; piece at 200,70 needs one at
                                    ' 200,40.
                                    If triangle38_4.Left - 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then
                                        ' That neighbour's d edge must have colour 3 or 4; its
                                        ' number goes to chiffre3d and trd2 enables row 2.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle38_4.Top = triangle38_1.Top
                                            triangle38_4.Left = triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour check identical to the first attempt's, filling chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61


                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Neighbour must sit 53 pixels higher at the same Left, and
                                    ' its b edge must carry colour 2 or 4.
                                    If triangle38_4.Top - 53 = ctrl3.Top And triangle38_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle38_4.Top = triangle38_1.Top
                                            triangle38_4.Left = triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same occupancy scan as after the first attempt; a placed even-suffixed piece at the
            ' same coordinates rejects the drop before the form opens.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                                    triangle38_4.Enabled = True

                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left

                                    triangle38_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next


            Next

            ' Form for the second attempt: row 1 pairs the neighbour's g number with this piece's
            ' d number, the mirror of the first attempt.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul()
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Larger-first ordering for subtraction, as in the first form.
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else
                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()

                            ' Random operand order for multiplication, 1 or 2 as traced above.
                            mul = Int((2 - 1 + 1) * Rnd + 1)
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else
                                calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's d number with this piece's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else
                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()

                                mul = Int((2 - 1 + 1) * Rnd + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"

                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row 3 pairs the upper neighbour's b number with this piece's h number, exactly
                ' as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul2.chiffre5.Text = chiffre4b
                                calculseul2.chiffre6.Text = chiffre1h
                            Else
                                calculseul2.chiffre5.Text = chiffre1h
                                calculseul2.chiffre6.Text = chiffre4b
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()

                                mul = Int((2 - 1 + 1) * Rnd + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4b
                                    calculseul2.chiffre6.Text = chiffre1h
                                Else
                                    calculseul2.chiffre5.Text = chiffre1h
                                    calculseul2.chiffre6.Text = chiffre4b
                                End If
                                calculseul2.signe3.Text = "x"

                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Rows without a matched neighbour are blanked and their answer boxes disabled,
                ' and the total is disabled when both are missing.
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
                ' Operand prefix labels, applied to row 1 and to whichever other rows exist.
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

        ' Third attempt, only when neither side match succeeded: the piece is tried below a placed
        ' piece, matching its h edge against the neighbour's b edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61


                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance of ten pixels around the spot 53 pixels below the
                                ' neighbour at the same Left. Neighbour at 200,100: a drop at Top
                                ' 258 gives 258-200-53 = 5 and matches; Top 265 gives 12 and does
                                ' not.
                                If triangle38_4.Top - ctrl.Top - 53 <= 10 And triangle38_4.Top - ctrl.Top - 53 >= -10 And triangle38_4.Left - ctrl.Left <= 10 And triangle38_4.Left - ctrl.Left >= -10 Then
                                    ' A b edge needs colour 2 or 4; its number is kept as
                                    ' chiffre2b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps the piece exactly 53 pixels under the neighbour so
                                        ' the side checks below can use equality.
                                        triangle38_4.Top = ctrl.Top + 53
                                        triangle38_4.Left = ctrl.Left
                                        triangle38_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If

                    Next

                Next

            Next
            ' With the piece under a neighbour, its left side is checked against a placed piece 30
            ' pixels to the left, whose d edge must fit.
            If trg3 = 1 Then
                For c = 1 To 61


                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact test: neighbour at piece Left minus 30 and the same
                                    ' Top, e.g. piece 253,100 needs 253,70.
                                    If triangle38_4.Left - 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            ' On success chiffre3d is set and trd3 enables row 2.
                                            trd3 = 1
                                        Else
                                            triangle38_4.Top = triangle38_1.Top
                                            triangle38_4.Left = triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right side check: a placed piece 30 pixels to the right, whose g edge must carry
            ' colour 1 or 4.
            If trg3 = 1 Then
                For f = 1 To 61


                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact test: neighbour Left equals piece Left plus 30, same
                                    ' Top.
                                    If triangle38_4.Left + 30 = ctrl3.Left And triangle38_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            ' The right-hand number goes into chiffre4g, and trh3
                                            ' enables row 3 even though this side is not the upper
                                            ' edge used for row 3 in the other two attempts.
                                            trh3 = 1
                                        Else

                                            triangle38_4.Top = triangle38_1.Top
                                            triangle38_4.Left = triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Occupancy scan once more, with the same rejection rule.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                                    triangle38_4.Enabled = True

                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left

                                    triangle38_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next


            Next

            ' Form for the third attempt: row 1 pairs the upper neighbour's b number with this
            ' piece's h number.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul()
                calculseul3.Show()
                If operation = 1 Then
                    ' Operand order per operation follows the same rules as the other two forms.
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculseul3.chiffre1.Text = chiffre2b
                            calculseul3.chiffre2.Text = chiffre1h
                        Else
                            calculseul3.chiffre1.Text = chiffre1h
                            calculseul3.chiffre2.Text = chiffre2b
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()

                            mul = Int((2 - 1 + 1) * Rnd + 1)
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2b
                                calculseul3.chiffre2.Text = chiffre1h
                            Else
                                calculseul3.chiffre1.Text = chiffre1h
                                calculseul3.chiffre2.Text = chiffre2b
                            End If
                            calculseul3.signe1.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul3.chiffre1.Text = chiffre2b
                                    calculseul3.chiffre2.Text = chiffre1h
                                Else
                                    calculseul3.chiffre1.Text = chiffre1h
                                    calculseul3.chiffre2.Text = chiffre2b
                                End If
                                calculseul3.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's d number with this piece's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else
                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()

                                mul = Int((2 - 1 + 1) * Rnd + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"

                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row 3 pairs the right neighbour's g number with this piece's d number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculseul3.chiffre5.Text = chiffre4g
                                calculseul3.chiffre6.Text = chiffre1d
                            Else
                                calculseul3.chiffre5.Text = chiffre1d
                                calculseul3.chiffre6.Text = chiffre4g
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()

                                mul = Int((2 - 1 + 1) * Rnd + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4g
                                    calculseul3.chiffre6.Text = chiffre1d
                                Else
                                    calculseul3.chiffre5.Text = chiffre1d
                                    calculseul3.chiffre6.Text = chiffre4g
                                End If
                                calculseul3.signe3.Text = "x"

                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Rows without a matched neighbour are blanked and disabled, as in the other
                ' forms.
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
                ' Operand prefix labels for the rows that exist.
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
        ' No attempt matched: the piece returns to triangle38_1's position. Its Enabled state is
        ' not changed here, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_4.Top = triangle38_1.Top
            triangle38_4.Left = triangle38_1.Left
        End If
        ' The counter rises only for placements that passed every colour and occupancy check,
        ' since every rejection leaves the handler earlier; the label shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
