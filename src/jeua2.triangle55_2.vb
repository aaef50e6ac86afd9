' Handles the mouse release over the piece triangle55_2 on Panel1. It tries to snap the piece
' beside or below a piece already locked in place, and on success opens a calculseul form holding
' up to three arithmetic pairs built from the touching sides. Three placement attempts run in a
' fixed order: to the right of a locked piece, then to its left, then below it. A later attempt
' runs only when no earlier one snapped, so at most one of trg1, trg2 and trg3 ends at 1. Colour
' codes and side numbers pass through the shared fields couleur1/couleur (via couleur_triangle)
' and chiffre/chiffred/chiffreg/chiffreb (via chiffrage). A side colour that does not fit, or an
' exact overlap with another locked piece, sends the piece back to triangle55_1's position and
' ends the handler early; a successful snap disables the piece and raises the placed-piece
' counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs for every button release over the piece. Apart from button 2, any release goes through
    ''' the whole placement search below. The handler ends in one of three ways: an early Exit Sub,
    ''' a return to triangle55_1's position, or the counter update at the bottom.
    ''' </summary>
    Private Sub triangle55_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_2.MouseUpEvent
        ' The right button swaps this piece for triangle55_3, brought to the front. The rest of the
        ' handler does not run after a right release.
        If e.button = 2 Then
            triangle55_2.Visible = False
            triangle55_3.Visible = True
            triangle55_3.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears the shared _mouseDown flag. A release with any other button except
        ' 2 still runs the search without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' At most one of these three forms is created on a release: calculseul1 for a snap to the
        ' right, calculseul2 for a snap to the left, and calculseul3 for a snap below.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul
        ' The trg, trd and trh flags are shared fields, so they are reset on each release. A 1
        ' left over from an earlier drop would otherwise skip attempts or fill form slots with
        ' stale numbers. trgN records that attempt N snapped; trdN and trhN record the two extra
        ' neighbours found after that snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this piece's three sides. Every touching side is paired
        ' with one of them: a neighbour's d side with chiffre1g, its g side with chiffre1d, and
        ' its b side with chiffre1h.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 1

        ' This is the first attempt, a snap to the right of a locked piece. Names are built as
        ' triangle<a>_<b> with a from 1 to 61 and b in 1, 3 and 5, so only odd-suffixed pieces are
        ' targets here. Each of the 183 names is compared with every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' triangle is a shared field. It holds the current candidate name and is also the
                ' text that Mid slices below.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls are targets, which is the same state this handler
                        ' gives triangle55_2 when it snaps. The second test accepts a drop only
                        ' while the piece's Top is more than one triangle1_1.Height above socle1's
                        ' Top.
                        If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", and a
                            ' length of 12 simply returns the rest. For triangle12_3, couleur1
                            ' becomes coul12_3d, the key of that piece's d side. couleur_triangle
                            ' runs before the position test, so couleur is refreshed for every
                            ' locked piece, not only a touching one.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a tolerance box of plus or minus 10 pixels around the spot
                            ' 30 pixels to the right of the target. Example: a target at Top 200,
                            ' Left 100 and a drop at Top 207, Left 138 give a Top difference of 7
                            ' and a Left difference of 138 - 130 = 8. Both are within 10, so the
                            ' piece snaps to Top 200, Left 130.
                            If (((triangle55_2.Top - ctrl.Top) <= 10) And ((triangle55_2.Top - ctrl.Top) >= -10)) And (((triangle55_2.Left - (ctrl.Left + 30)) <= 10) And ((triangle55_2.Left - (ctrl.Left + 30)) >= -10)) Then
                                ' test pour savoir qu'il y a une couleur de triangle
                                If couleur = 2 Or couleur = 4 Then
                                    ' A d side accepts only colour codes 2 and 4. chiffrage then
                                    ' turns the same key into the side's number, which is read
                                    ' back from chiffred and kept in chiffre2d as the first pair's
                                    ' neighbour number.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is placed exactly on the target's grid position.
                                    ' The neighbour searches below depend on this, because they
                                    ' compare positions with equality rather than the 10-pixel
                                    ' tolerance. The scan keeps going after a snap, so a later
                                    ' matching target can move the piece again or send it back.
                                    triangle55_2.Top = ctrl.Top
                                    triangle55_2.Left = ctrl.Left + 30
                                    triangle55_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A touching target whose d side has the wrong colour rejects
                                    ' the drop. The piece returns to triangle55_1's position and
                                    ' the handler ends, so no form opens and the counter is
                                    ' unchanged.
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This is the second step of attempt 1 and runs only after a snap. It looks for a locked
        ' piece exactly 30 pixels to the right at the same Top and reads that piece's g side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key is built, and its colour fetched, for every locked
                                ' piece scanned, before the position check. Because positions are
                                ' compared with =, a neighbour even one pixel off is ignored
                                ' rather than rejected.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' conditions group triangle
                                If (triangle55_2.Left + 30) = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                    ' test couleur
                                    If couleur = 3 Or couleur = 4 Then
                                        ' A g side accepts colour codes 3 and 4. Its number is
                                        ' stored in chiffre3g and is paired with chiffre1d in the
                                        ' form's second pair.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap has already disabled the piece at this point.
                                        ' So besides moving it back to triangle55_1's position,
                                        ' this branch enables it again before the early exit.
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        triangle55_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the third step of attempt 1. It looks for a locked piece exactly 53 pixels
        ' higher at the same Left; that piece's b side accepts any colour code from 1 to 4. Its
        ' number goes into chiffre4b and is paired with chiffre1h. Example: after a snap to Top
        ' 200, Left 130, a piece at Top 147, Left 130 matches.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle55_2.Top - 53) = ctrl3.Top And triangle55_2.Left = ctrl3.Left Then
                                    ' test couleur
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Only a b colour code outside 1 to 4 reaches this branch.
                                        ' It undoes the snap the same way a bad g side does.
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        triangle55_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' This overlap check runs whether or not the piece snapped. h runs over odd numbers 1 to
        ' 61 and i over 2, 4 and 6, so the check covers the even-suffixed pieces. That set
        ' includes triangle55_2 itself, which is why its own name is excluded. Any other locked
        ' piece at exactly the same Top and Left undoes the drop and ends the handler.
        For h = 1 To 61 Step 2
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                triangle55_2.Enabled = True
                                triangle55_2.Top = triangle55_1.Top
                                triangle55_2.Left = triangle55_1.Left
                                triangle55_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Builds the exercise for a right-hand snap. The form is shown before its fields are
        ' filled; Show does not block, so the remaining assignments go to the open form.
        If trg1 = 1 Then
            calculseul1 = New calculseul
            calculseul1.Show()

            ' operation selects the arithmetic. With 1, the numbers are added, neighbour's number
            ' first. With 2 and 4, the larger of the two numbers goes first. With 3, they are
            ' multiplied in a random order. Example for 2: chiffre2d = 3 and chiffre1g = 5 produce
            ' 5 - 3. On a tie the piece's own number goes first. Any other value of operation
            ' leaves both fields and the sign as the form created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                If operation = 2 Then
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
                        ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1),
                        ' so Int(2 * Rnd() + 1) is either 1 or 2. Example: Rnd = 0.73 gives
                        ' Int(2.46) = 2, which puts the piece's own number first.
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
                    Else
                        If operation = 4 Then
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
            ' The second pair comes from the right-hand neighbour. It follows the same operation
            ' rules, using chiffre3g against chiffre1d, and fills chiffre3, chiffre4 and signe2.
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
                            mul = Int((2 * Rnd()) + 1)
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

            ' The third pair comes from the piece above. It uses chiffre4b against chiffre1h and
            ' fills chiffre5, chiffre6 and signe3.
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
                            mul = Int((2 * Rnd()) + 1)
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

            ' A neighbour that was not found has its slot filled with "/" and its result box
            ' disabled. The first pair is always filled here, because this block runs only when
            ' trg1 is 1.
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
            ' total is disabled only when both extra pairs are missing. If either one is present,
            ' total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each shown number gets the label nombrechiffre followed
            ' by " x". m1 and m2 belong to the first pair and are always set. m3 to m6 are set
            ' only for pairs that exist, so the labels of a missing pair stay as the form created
            ' them.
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

        ' This is the second attempt, tried only when the first did not snap. The drop must lie
        ' within 10 pixels of the spot 30 pixels to the left of the target, and the target's g
        ' side must have colour 3 or 4. Example: a target at Top 200, Left 100 and a drop at Top
        ' 195, Left 64 give differences of -5 and 64 - 70 = -6. The piece snaps to Top 200, Left
        ' 70.
        If trg1 = 0 Then
            ' The loop variables and the shared fields triangle and ctrl are reused from the first
            ' attempt. Their old values play no part here.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' conditions triangle
                                If (((triangle55_2.Top - ctrl.Top) <= 10) And ((triangle55_2.Top - ctrl.Top) >= -10)) And (((triangle55_2.Left - (ctrl.Left - 30)) <= 10) And ((triangle55_2.Left - (ctrl.Left - 30)) >= -10)) Then
                                    ' test couleur
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle55_2.Top = ctrl.Top
                                        triangle55_2.Left = ctrl.Left - 30
                                        triangle55_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not reset
                                        ' anywhere in this handler. After a left-hand snap it
                                        ' stays 1 for any later reader.
                                        gauche = 1
                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a left-hand snap, the side neighbour is the locked piece 30 pixels further
            ' left at the same Top. Its d side (colour 2 or 4) gives chiffre3d, which is paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' conditions group
                                    If (triangle55_2.Left - 30) = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                        ' test couleur
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece above is found exactly as in the first attempt, 53 pixels up at the same
            ' Left. It again fills chiffre4b, paired with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' conditions triangle
                                    If (triangle55_2.Top - 53) = ctrl3.Top And triangle55_2.Left = ctrl3.Left Then
                                        ' test couleur
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This is the same overlap check as after the first attempt. It now applies to the
            ' left-hand snap position, or to the drop position when there was no snap.
            For h = 1 To 61 Step 2
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                    triangle55_2.Enabled = True
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left
                                    triangle55_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calculseul2 is filled like calculseul1, with the pairs chiffre2g/chiffre1d,
            ' chiffre3d/chiffre1g and chiffre4b/chiffre1h. A new form is created each time this
            ' branch runs.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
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
                            mul = Int((2 * Rnd()) + 1)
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
                                mul = Int((2 * Rnd()) + 1)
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
                                mul = Int((2 * Rnd()) + 1)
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

                ' Missing neighbours are blanked with "/" and their result boxes disabled,
                ' following the same rules as for calculseul1.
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

        ' This is the third attempt, tried only when neither side snap worked. The drop must lie
        ' within 10 pixels of the spot 53 pixels below a locked target at the same Left, and the
        ' target's b side may have any colour code from 1 to 4. Example: a target at Top 100, Left
        ' 40 and a drop at Top 160, Left 45 give 160 - 100 - 53 = 7 and 5. The piece snaps to Top
        ' 153, Left 40.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' conditions triangle
                                If (((triangle55_2.Top - ctrl.Top - 53) <= 10) And ((triangle55_2.Top - ctrl.Top - 53) >= -10)) And (((triangle55_2.Left - (ctrl.Left)) <= 10) And ((triangle55_2.Left - (ctrl.Left)) >= -10)) Then
                                    ' test couleur
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b holds the target's b number. It becomes the
                                        ' first pair of calculseul3, against chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle55_2.Top = ctrl.Top + 53
                                        triangle55_2.Left = ctrl.Left
                                        triangle55_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below a target, the side neighbours sit at the piece's own Top. The one 30 pixels to
            ' the left contributes its d side (colour 2 or 4), giving chiffre3d against chiffre1g.
            ' The one 30 pixels to the right contributes its g side (colour 3 or 4), giving
            ' chiffre4g against chiffre1d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle55_2.Left - 30) = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                        ' test couleur
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this attempt the right-hand neighbour's number goes into chiffre4g. So the form's
            ' third pair is built against chiffre1d instead of chiffre1h.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle55_2.Left + 30) = ctrl3.Left And triangle55_2.Top = ctrl3.Top Then
                                        ' test couleur
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs a third time. A snap below can still be undone here even
            ' after both side neighbours were accepted.
            For h = 1 To 61 Step 2
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                    triangle55_2.Enabled = True
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left
                                    triangle55_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calculseul3's first pair is the snapped b side against chiffre1h. The left and right
            ' neighbours fill the second and third pairs.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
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
                            mul = Int((2 * Rnd()) + 1)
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
                                mul = Int((2 * Rnd()) + 1)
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
                                mul = Int((2 * Rnd()) + 1)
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

                ' The blanking rules here are the same as for the other two forms.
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

        ' No attempt snapped, so the piece returns to triangle55_1's position. It is still
        ' enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_2.Top = triangle55_1.Top
            triangle55_2.Left = triangle55_1.Left
        End If

        ' At most one of the three flags can be 1, so each successful drop adds exactly one to
        ' compteurtriangle, which is then shown in compteur. Drops that ended through an Exit Sub
        ' never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
