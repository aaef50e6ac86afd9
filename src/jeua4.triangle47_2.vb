' Handles the release of the draggable piece triangle47_2 on Panel1. It tries to snap the piece
' against a disabled triangle control, checks the colour code of every side it touches, and then
' either locks the piece in place or sends it back to the position of triangle47_1. Three
' placements are tried in turn: the neighbour to the left, to the right, or directly above the
' piece, and each later one runs only when the earlier ones found no match. For each accepted
' side, couleur_triangle and chiffrage are called through the shared fields couleur1/couleur and
' chiffre/chiffred, chiffreg, chiffreb. The resulting numbers are paired with this piece's own
' side values in a new calculseul sheet whose operator depends on operation. A right-button
' release instead swaps the piece for triangle47_3, and every accepted drop raises
' compteurtriangle by one, while a rejected side exits early without opening a sheet or counting.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The phases run in a fixed order: button handling, flag reset, then up to three placement
    ''' attempts, each made of a first contact, two further neighbour checks, an overlap guard and
    ''' the sheet. The fallback and the counter come last, and any rejection returns before them.
    ''' </summary>
    Private Sub triangle47_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_2.MouseUpEvent
        ' A right-button release (button 2) hides this piece and shows triangle47_3 in its place,
        ' then returns before the flags, positions or counter below are touched. The trXn flags
        ' therefore keep their earlier values until the next release with another button.
        If e.button = 2 Then
            triangle47_2.Visible = False
            triangle47_3.Visible = True
            triangle47_3.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. Any other button except 2 leaves it as it is but
        ' still runs all of the snapping below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The flags are cleared on every release, so a result from an earlier drop cannot open a
        ' sheet or raise the counter.
        trg1 = 0
        ' In each trXn flag, the digit n is the placement attempt. The letter picks what it
        ' unlocks: g the first sheet row (the snap itself), d the second row and h the third row.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own side values, reset on every release. In every sheet row the
        ' own g value is paired with a neighbour's d value, the own d value with a neighbour's g
        ' value, and the own h value with a neighbour's b value.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 2

        ' Attempt 1 places the neighbour to the left, so the piece's target is 30 units right of
        ' it (Left + 30) at the same Top. Only names triangle1_1 to triangle61_5 with odd suffix
        ' 1, 3 or 5 are tried, and each name is matched by walking all of Panel1.Controls, so
        ' every candidate name costs a full pass over the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Mid from position 9 skips the eight letters of "triangle", so "triangle12_3"
                ' yields "12_3". The side name then becomes "coul12_3d", and the length of 12
                ' simply reaches the end of any suffix.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as neighbours. A drop is considered only
                        ' while the piece's Top is above socle1.Top minus one triangle height, so
                        ' a drop lower than that matches nothing here and ends with the piece sent
                        ' back to triangle47_1 if no attempt matches.
                        If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - Me.triangle1_1.Height Then
                            ' couleur_triangle receives the neighbour's d-side name through
                            ' couleur1, and the code reads couleur after the call. It runs for
                            ' every disabled odd triangle, before the position test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Snap tolerance: both offsets must fall within ±10 of the target. For
                            ' example, a neighbour at Left 100, Top 200 accepts a drop with Left
                            ' from 120 to 140 and Top from 190 to 210.
                            If (triangle47_2.Top - ctrl.Top <= 10) And (triangle47_2.Top - ctrl.Top >= -10) And (triangle47_2.Left - (ctrl.Left + 30) <= 10) And (triangle47_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' A neighbour's d side accepts contact only with colour code 1 or
                                ' 4. Any other code rejects the whole drop, even if a different
                                ' neighbour would have fitted.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage takes the side name in chiffre, and its number is
                                    ' then read from chiffred. It is copied at once into chiffre2d
                                    ' because later chiffrage calls reuse the same shared fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact target because the row 2, row 3
                                    ' and overlap checks that follow use exact equality. Disabling
                                    ' it puts it in the same state these scans look for in placed
                                    ' triangles.
                                    triangle47_2.Top = ctrl.Top
                                    triangle47_2.Left = ctrl.Left + 30
                                    triangle47_2.Enabled = False
                                    ' trg1 gates the row 2 and row 3 checks and the sheet, and it
                                    ' also keeps attempts 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' On a rejected contact the piece goes back to triangle47_1's
                                    ' position and the handler ends. No flag is set, no sheet
                                    ' opens and the counter is left unchanged.
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Row 2 for attempt 1 needs a disabled odd triangle exactly 30 units to the right of the
        ' snapped piece at the same Top, and its g side must carry code 2 or 4. No tolerance is
        ' used, since the piece now sits on exact coordinates.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The test uses exact equality. With the piece at Left 130, Top
                                ' 200, only a triangle at Left 160, Top 200 qualifies.
                                If triangle47_2.Left + 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A rejection after the snap must re-enable the piece that
                                        ' the snap disabled before sending it back. trg1 stays 1,
                                        ' but the early exit skips the sheet and the counter.
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        triangle47_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Row 3 for attempt 1 looks at the triangle exactly 53 units above (Top - 53) at the same
        ' Left and pairs its b side with this piece's h side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle47_2.Top - 53 = ctrl3.Top And triangle47_2.Left = ctrl3.Left Then
                                    ' On a b side, all four codes 1 to 4 accept, so only a code
                                    ' outside that range rejects the drop here.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This rejection is handled like the row 2 case:
                                        ' re-enable, return to triangle47_1's position and end
                                        ' without a sheet or count.
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        triangle47_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Overlap guard: an even-suffix triangle already disabled at exactly the piece's position
        ' means the spot is taken, so the piece is returned. This guard runs even when attempt 1
        ' found nothing, and then it compares against the unsnapped drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle47_2 itself. That piece is
                            ' even-suffixed and, after a snap, disabled at this very position, so
                            ' without the test it would always reject itself.
                            If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                triangle47_2.Enabled = True
                                triangle47_2.Top = triangle47_1.Top
                                triangle47_2.Left = triangle47_1.Left
                                triangle47_2.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next

        Next
        ' Attempt 1 passed every check, so a new calculseul sheet is created and shown before it
        ' is filled. Row 1 holds the first contact: the left neighbour's d value and this piece's
        ' g value.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the operator. Addition (1) writes the neighbour value first,
            ' subtraction (2) and division (4) put the larger value first, and multiplication (3)
            ' picks the order at random. For example, with a neighbour value of 5 and an own value
            ' of 7, subtraction shows 7 - 5.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Ties fall to the else branch, which writes this piece's value first; with equal
                ' values the order makes no difference.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2, each about half the time, which
                ' only decides which factor is written first.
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
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 uses the right-hand neighbour found by the trd1 check: its g value is paired
            ' with this piece's d value, under the same operator rules as row 1.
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
                    ' The order is drawn again for each row, so the factors in different rows of
                    ' one sheet may come out in different orders.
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
            ' Row 3 uses the triangle above, pairing its b value with this piece's h value.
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

            ' A row with no neighbour shows "/" in both operands and its result box, and that box
            ' is disabled, so only existing rows can be answered.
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
            ' present it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row that exists gets multiplier labels built from
            ' nombrechiffre, so a nombrechiffre of 3 shows "3 x". m1 and m2 belong to row 1, which
            ' always exists at this point.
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

        ' Attempt 2 runs only when attempt 1 did not snap. The neighbour lies to the right, so the
        ' target is 30 units left of it (Left - 30) at the same Top, and the neighbour's g side
        ' must carry code 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' With the neighbour at Left 100, Top 200, a drop with Left from
                                ' 60 to 80 and Top from 190 to 210 snaps to Left 70, Top 200.
                                If (triangle47_2.Top - ctrl.Top <= 10) And (triangle47_2.Top - ctrl.Top >= -10) And (triangle47_2.Left - (ctrl.Left - 30) <= 10) And (triangle47_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_2.Top = ctrl.Top
                                        triangle47_2.Left = ctrl.Left - 30
                                        triangle47_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' The piece was not yet disabled on this path, so
                                        ' returning it needs no Enabled reset.
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Row 2 for attempt 2 looks exactly 30 units to the left of the piece and reads that
            ' triangle's d side, which accepts codes 1 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle47_2.Left - 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' Row 3 is the triangle 53 units above, as in attempt 1, and it writes the same
            ' chiffre4b field. Only one attempt reaches its sheet per release, so the two uses
            ' cannot clash.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle47_2.Top - 53 = ctrl3.Top And triangle47_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This is the same overlap guard as in attempt 1, now checked against the position
            ' attempt 2 may have snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                    triangle47_2.Enabled = True
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    triangle47_2.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' In the attempt 2 sheet, row 1 pairs the right neighbour's g value with this piece's
            ' d value. Row 2 pairs the left neighbour's d value with the own g value, and row 3
            ' pairs the upper neighbour's b value with the own h value.
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                ' The operator rules match the attempt 1 sheet: the neighbour value comes first
                ' for addition, the larger value first for subtraction and division, and a random
                ' order for multiplication.
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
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
                ' The placeholder and disabling rules are the same as in the attempt 1 sheet, now
                ' driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule, gated by trd2 and trh2 for rows 2
                ' and 3.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when both earlier attempts failed. The piece sits directly below the
        ' neighbour at Top + 53 and the same Left, and the neighbour's b side accepts any code
        ' from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The 53 offset is removed before the ±10 window is applied. A
                                ' neighbour at Top 200, Left 100 accepts a drop with Top from 243
                                ' to 263 and Left from 90 to 110, and the piece snaps to Top 253,
                                ' Left 100.
                                If (triangle47_2.Top - ctrl.Top - 53 <= 10) And (triangle47_2.Top - ctrl.Top - 53 >= -10) And ((triangle47_2.Left - ctrl.Left <= 10) And (triangle47_2.Left - ctrl.Left >= -10)) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle47_2.Top = ctrl.Top + 53
                                        triangle47_2.Left = ctrl.Left
                                        triangle47_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Row 2 for attempt 3 is the triangle exactly 30 units to the left, read on its d
            ' side, which accepts codes 1 or 4.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle47_2.Left - 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' Row 3 here is the triangle 30 units to the right, read on its g side (codes 2 or 4),
            ' rather than the one above as in the other attempts. Its value goes to chiffre4g
            ' instead of chiffre4b.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle47_2.Left + 30 = ctrl3.Left And triangle47_2.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This is the same overlap guard again, checked against attempt 3's snapped position
            ' or the raw drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                    triangle47_2.Enabled = True
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    triangle47_2.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' In the attempt 3 sheet, row 1 pairs the upper neighbour's b value with this piece's
            ' h value. Row 2 pairs the left neighbour's d value with the own g value, and row 3
            ' pairs the right neighbour's g value with the own d value.
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If


                End If
                ' Because row 3 here comes from the right neighbour, it pairs chiffre4g with
                ' chiffre1d instead of the b and h values used in attempts 1 and 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" placeholders and disabled result boxes, now decided by trd3
                ' and trh3.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' In attempt 3 the multiplier labels for rows 2 and 3 depend on the left and right
                ' neighbours.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' When no attempt snapped, including any drop below the socle1 limit, the piece returns to
        ' triangle47_1's position. It was never disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_2.Top = triangle47_1.Top
            triangle47_2.Left = triangle47_1.Left
        End If
        ' This point is reached only when no rejection exited early, so each accepted drop adds
        ' exactly one: a counter of 4 becomes 5, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
