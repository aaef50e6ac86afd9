Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle1_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_3.MouseUpEvent
        ' Only the right-click swap is conditional. The placement check below does not run after it.
        If e.button = 2 Then
            ' The swap leaves triangle1_4 at whatever position it already has, and BringToFront
            ' draws it above any overlapping control in Panel1.
            triangle1_3.Visible = False
            triangle1_4.Visible = True
            triangle1_4.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is a class-level flag and is cleared only for button 1; a release with any
        ' other button except 2 leaves it as it was but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine attachment flags restart at 0 on every release. trg1, trg2 and trg3 record
        ' which snap case matched, and trd1..3 and trh1..3 record the extra neighbours found for
        ' that case; together they decide which rows of the calculseul form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own three numbers, each paired with a neighbour's number from
        ' chiffrage; for example chiffre1g = 3 is paired with chiffre2d in the first case.
        chiffre1g = 3
        chiffre1d = 5
        chiffre1b = 6

        ' First case: a stray over every candidate name from triangle1_2 to triangle61_6 with an
        ' even suffix (b takes 2, 4, 6; 3 * 20 + 1 = 61 rows), looking for a placed piece this one
        ' was dropped just to the right of.
        For a = 1 To 3 * 20 + 1
            For b = 2 To 3 * 2 Step 2
                triangle = "triangle" & a & "_" & b
                ' Names are matched against Panel1.Controls by string, so a name with no such
                ' control simply never matches; each candidate name costs a full pass over the
                ' panel's controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how a piece is marked as placed. The socle1 test
                        ' further limits this first match to pieces whose Top lies above
                        ' socle1.Top minus the height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(…, 9, 12) drops the eight-character "triangle" prefix and keeps
                            ' the rest, so triangle5_4 gives "coul5_4d"; couleur is read only
                            ' after couleur_triangle runs on it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The tolerance is ±10 pixels on both axes around (ctrl.Left + 30,
                            ' ctrl.Top). Example: ctrl at Left 100, Top 200 and this piece dropped
                            ' at Left 135, Top 195 give differences 5 and -5, so it matches and
                            ' snaps to Left 130, Top 200.
                            If triangle1_3.Top - ctrl.Top <= 10 And triangle1_3.Top - ctrl.Top >= -10 And triangle1_3.Left - (ctrl.Left + 30) <= 10 And triangle1_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 allows attaching on this side; any other
                                ' value rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre carries the same "coul…d" name into chiffrage, and
                                    ' the chiffred it leaves becomes chiffre2d, the neighbour's
                                    ' operand in row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' scans below compare positions with = and no tolerance.
                                    triangle1_3.Top = ctrl.Top
                                    triangle1_3.Left = ctrl.Left + 30
                                    ' Disabling puts this piece in the same placed state the scans
                                    ' look for in other pieces; the later rejection paths set it
                                    ' back to True.
                                    triangle1_3.Enabled = False
                                    ' trg1 = 1 selects the first form layout and makes the second
                                    ' and third cases be skipped.
                                    trg1 = 1
                                Else
                                    ' Returning the piece to triangle1_2's coordinates and leaving
                                    ' the handler is the rejection used throughout: no form opens
                                    ' and the counter does not change.
                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Second step of the first case: with the piece snapped, look for a placed piece exactly
        ' 30 pixels to its right at the same Top, checked through that piece's "coul…g" name.
        If trg1 = 1 Then
            For c = 1 To 3 * 20 + 1
                For d = 2 To 3 * 2 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the first scan, the neighbour scans do not apply the socle1
                            ' height limit.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works only because the piece was just snapped;
                                ' snapped at Left 130, Top 200, a neighbour at Left 160, Top 200
                                ' qualifies and one at Left 161 does not.
                                If triangle1_3.Left + 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                    ' A right-side neighbour is accepted for couleur 3 or 4; its
                                    ' number becomes chiffre3g, and trd1 turns on row 2 of the
                                    ' form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' A refused neighbour undoes the snap already made: the
                                        ' piece goes back to triangle1_2's spot and is re-enabled,
                                        ' since it was disabled when it snapped.
                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        triangle1_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Third step of the first case: a placed piece with the same Left and a Top exactly 53
        ' greater lies directly below and is checked through its "coul…h" name.
        If trg1 = 1 Then
            For f = 1 To 3 * 20 + 1
                For g = 2 To 3 * 2 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The "h" suffix is used for the piece below in every case, and
                                ' its number always lands in chiffre4h.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle1_3.Top + 53 = ctrl3.Top And triangle1_3.Left = ctrl3.Left Then
                                    ' couleur 2 or 4 accepts the piece below; chiffre4h and trh1
                                    ' then fill row 3 of the form.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        triangle1_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on placed pieces with odd suffixes 1, 3 and 5, which the earlier scans
        ' never look at; it runs whether or not a snap happened, on the current position.
        For h = 1 To 3 * 20 + 1
            For i = 1 To 3 * 2 - 1 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' A placed piece sitting exactly on this piece's coordinates means the
                            ' spot is taken. The name test stops the piece matching itself, since
                            ' its own name fits the odd-suffix pattern.
                            If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And
                                    ctrl4.Name <> "triangle1_3" Then

                                triangle1_3.Enabled = True

                                triangle1_3.Top = triangle1_2.Top
                                triangle1_3.Left = triangle1_2.Left
                                triangle1_3.Enabled = True
                                ' Leaving here also skips the form and the counter, even when a
                                ' snap and neighbours were found above.
                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next

        Next
        ' The exercise form is built only for the first case. A fresh calculseul instance is
        ' created and shown on each accepted drop, and its fields are filled after Show, while it
        ' is already visible.
        If trg1 = 1 Then
            Dim calculseul4 As New calculseul
            calculseul4.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            valide.Text = "1"
            ' Row 1 pairs the left neighbour's chiffre2d with this piece's chiffre1g. operation
            ' picks the sign: 1 is "+", 2 "-", 3 "x", 4 ":"; any other value leaves row 1 empty.
            If operation = 1 Then
                calculseul4.chiffre1.Text = chiffre2d
                calculseul4.chiffre2.Text = chiffre1g
                calculseul4.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first; chiffre2d = 2 and
                ' chiffre1g = 3 shows 3 - 2 rather than 2 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul4.chiffre1.Text = chiffre2d
                    calculseul4.chiffre2.Text = chiffre1g
                Else
                    calculseul4.chiffre1.Text = chiffre1g
                    calculseul4.chiffre2.Text = chiffre2d
                End If
                calculseul4.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. That is a coin flip for operand order in multiplication, reseeded by
                ' Randomize before each flip.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul4.chiffre1.Text = chiffre2d
                    calculseul4.chiffre2.Text = chiffre1g
                Else
                    calculseul4.chiffre1.Text = chiffre1g
                    calculseul4.chiffre2.Text = chiffre2d
                End If
                calculseul4.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater operand first, as in subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul4.chiffre1.Text = chiffre2d
                    calculseul4.chiffre2.Text = chiffre1g
                Else
                    calculseul4.chiffre1.Text = chiffre1g
                    calculseul4.chiffre2.Text = chiffre2d
                End If
                calculseul4.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-side neighbour was found, pairing chiffre3g with
            ' chiffre1d under the same operand rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul4.chiffre3.Text = chiffre3g
                    calculseul4.chiffre4.Text = chiffre1d
                    calculseul4.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul4.chiffre3.Text = chiffre3g
                        calculseul4.chiffre4.Text = chiffre1d
                    Else
                        calculseul4.chiffre3.Text = chiffre1d
                        calculseul4.chiffre4.Text = chiffre3g
                    End If
                    calculseul4.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul4.chiffre3.Text = chiffre3g
                        calculseul4.chiffre4.Text = chiffre1d
                    Else
                        calculseul4.chiffre3.Text = chiffre1d
                        calculseul4.chiffre4.Text = chiffre3g
                    End If
                    calculseul4.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul4.chiffre3.Text = chiffre3g
                        calculseul4.chiffre4.Text = chiffre1d
                    Else
                        calculseul4.chiffre3.Text = chiffre1d
                        calculseul4.chiffre4.Text = chiffre3g
                    End If
                    calculseul4.signe2.Text = ":"
                End If
            End If
            ' Row 3 uses the neighbour below, pairing chiffre4h with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul4.chiffre5.Text = chiffre4h
                    calculseul4.chiffre6.Text = chiffre1b
                    calculseul4.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul4.chiffre5.Text = chiffre4h
                        calculseul4.chiffre6.Text = chiffre1b
                    Else
                        calculseul4.chiffre5.Text = chiffre1b
                        calculseul4.chiffre6.Text = chiffre4h
                    End If
                    calculseul4.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul4.chiffre5.Text = chiffre4h
                        calculseul4.chiffre6.Text = chiffre1b
                    Else
                        calculseul4.chiffre5.Text = chiffre1b
                        calculseul4.chiffre6.Text = chiffre4h
                    End If
                    calculseul4.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul4.chiffre5.Text = chiffre4h
                        calculseul4.chiffre6.Text = chiffre1b
                    Else
                        calculseul4.chiffre5.Text = chiffre1b
                        calculseul4.chiffre6.Text = chiffre4h
                    End If
                    calculseul4.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in its operands and answer box, and the box is
            ' disabled so only real pairs can be answered.
            If trd1 = 0 Then
                calculseul4.chiffre3.Text = "/"
                calculseul4.chiffre4.Text = "/"
                calculseul4.resultat2.Text = "/"
                calculseul4.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul4.chiffre5.Text = "/"
                calculseul4.chiffre6.Text = "/"
                calculseul4.resultat3.Text = "/"
                calculseul4.resultat3.Enabled = False
            End If
            ' With only row 1 filled there is nothing to add up, so the total box also shows "/"
            ' and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul4.total.Text = "/"
                calculseul4.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a prefix label built from
            ' nombrechiffre; with nombrechiffre 2 it reads "2 x". m1 and m2 are always set, the
            ' other labels only for rows that are filled.
            If chiffremultiple = 1 Then
                calculseul4.m1.Text = nombrechiffre & " x"
                calculseul4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul4.m3.Text = nombrechiffre & " x"
                    calculseul4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul4.m5.Text = nombrechiffre & " x"
                    calculseul4.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second case, tried only when the first found nothing: the piece is dropped to the left
        ' of a placed piece, within ±10 pixels of (ctrl.Left - 30, ctrl.Top).
        If trg1 = 0 Then

            For a = 1 To 3 * 20 + 1
                For b = 2 To 3 * 2 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the first neighbour is checked through its "coul…g" name,
                                ' and couleur 3 or 4 accepts it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Left 100, Top 200 and the piece dropped at Left
                                ' 65, Top 208 give 65 - 70 = -5 and 8, both in range, so it snaps
                                ' to Left 70, Top 200.
                                If triangle1_3.Top - ctrl.Top <= 10 And triangle1_3.Top - ctrl.Top >= -10 And triangle1_3.Left - (ctrl.Left - 30) <= 10 And triangle1_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_3.Top = ctrl.Top
                                        triangle1_3.Left = ctrl.Left - 30
                                        triangle1_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case and is never reset
                                        ' by this handler.
                                        gauche = 1
                                    Else
                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Once snapped, a placed piece exactly 30 pixels to the left, checked by its "coul…d"
            ' name with couleur 1 or 4, supplies chiffre3d and sets trd2 for row 2.
            If trg2 = 1 Then
                For c = 1 To 3 * 20 + 1
                    For d = 2 To 3 * 2 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle1_3.Left - 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The piece directly below (Top + 53, same Left) is checked as in the first case, this
            ' time setting trh2.
            If trg2 = 1 Then
                For f = 1 To 3 * 20 + 1
                    For g = 2 To 3 * 2 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle1_3.Top + 53 = ctrl3.Top And triangle1_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the first case, applied to the possibly snapped position.
            For h = 1 To 3 * 20 + 1
                For i = 1 To 3 * 2 - 1 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And
                                        ctrl4.Name <> "triangle1_3" Then

                                    triangle1_3.Enabled = True

                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    triangle1_3.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next

            Next
            ' This form mirrors the first case with the sides swapped: row 1 pairs chiffre2g with
            ' chiffre1d, and row 2 pairs chiffre3d with chiffre1g. Row 3 still pairs chiffre4h
            ' with chiffre1b.
            If trg2 = 1 Then
                Dim calculseul4 As New calculseul
                calculseul4.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                valide.Text = "1"
                If operation = 1 Then
                    calculseul4.chiffre1.Text = chiffre2g
                    calculseul4.chiffre2.Text = chiffre1d
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul4.chiffre1.Text = chiffre2g
                        calculseul4.chiffre2.Text = chiffre1d
                    Else
                        calculseul4.chiffre1.Text = chiffre1d
                        calculseul4.chiffre2.Text = chiffre2g
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2g
                        calculseul4.chiffre2.Text = chiffre1d
                    Else
                        calculseul4.chiffre1.Text = chiffre1d
                        calculseul4.chiffre2.Text = chiffre2g
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul4.chiffre1.Text = chiffre2g
                        calculseul4.chiffre2.Text = chiffre1d
                    Else
                        calculseul4.chiffre1.Text = chiffre1d
                        calculseul4.chiffre2.Text = chiffre2g
                    End If
                    calculseul4.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4h
                        calculseul4.chiffre6.Text = chiffre1b
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = ":"
                    End If
                End If

                ' Rows that are not filled get the same "/" and disabling, driven here by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third case, tried only when neither side case matched: the piece is dropped above a
        ' placed piece, within ±10 pixels of (ctrl.Left, ctrl.Top - 53), checked through the
        ' neighbour's "coul…h" name with couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 3 * 20 + 1
                For b = 2 To 3 * 2 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 shifts the target upward. With ctrl.Top 300 and the
                                ' piece dropped at Top 250, 250 - 300 + 53 = 3 is in range, and
                                ' the piece snaps to Top 247.
                                If triangle1_3.Top - ctrl.Top + 53 <= 10 And triangle1_3.Top - ctrl.Top + 53 >= -10 And triangle1_3.Left - ctrl.Left <= 10 And triangle1_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle1_3.Top = ctrl.Top - 53
                                        triangle1_3.Left = ctrl.Left
                                        triangle1_3.Enabled = False
                                        ' trg3 = 1 selects the third form layout and lets the
                                        ' side-neighbour scans below run.
                                        trg3 = 1
                                    Else
                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Once snapped above, a placed piece exactly 30 pixels to the left is checked by its
            ' "coul…d" name for row 2.
            If trg3 = 1 Then
                For c = 1 To 3 * 20 + 1
                    For d = 2 To 3 * 2 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle1_3.Left - 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' A placed piece exactly 30 pixels to the right, accepted for couleur 3 or 4, also
            ' sets trd3 and stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 3 * 20 + 1
                    For g = 2 To 3 * 2 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle1_3.Left + 30 = ctrl3.Left And triangle1_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the other two cases.
            For h = 1 To 3 * 20 + 1
                For i = 1 To 3 * 2 - 1 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And
                                        ctrl4.Name <> "triangle1_3" Then

                                    triangle1_3.Enabled = True

                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    triangle1_3.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next

            Next
            ' Row 1 here pairs chiffre2h, from the piece this one now sits above, with this
            ' piece's chiffre1b.
            If trg3 = 1 Then
                Dim calculseul4 As New calculseul
                calculseul4.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                valide.Text = "1"
                If operation = 1 Then
                    calculseul4.chiffre1.Text = chiffre2h
                    calculseul4.chiffre2.Text = chiffre1b
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = ":"
                End If

                ' Row 2 shows chiffre3d with chiffre1g under the usual operand rules whenever trd3
                ' is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4h
                        calculseul4.chiffre6.Text = chiffre1b
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = ":"
                    End If
                End If

                ' Rows that are not filled get the same "/" and disabling, driven by trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If
                ' The prefix labels again follow which rows are filled, through trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Si la réponse est fausse alors on remet le triangle à sa place initiale
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' This is reached only when no case snapped and no earlier Exit Sub fired; the piece
            ' returns to triangle1_2's position and its Enabled state is not changed.
            triangle1_3.Top = triangle1_2.Top
            triangle1_3.Left = triangle1_2.Left
        End If
        ' The counter rises by one per accepted placement, and compteur displays the running
        ' value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
