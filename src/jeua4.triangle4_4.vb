' Handles the release of one draggable triangle piece on a board held in Panel1. A right click
' swaps it for triangle4_5; any other release tests the drop against pieces already placed there.
' Three anchors are tried in turn, a placed piece to the left, then one to the right, then one
' above, and the first one within 10 pixels with an accepted colour snaps this piece into place
' and disables it. The two remaining sides are then checked for exact neighbours, and a colour
' mismatch or an occupied spot sends the piece back to triangle4_1's position. Each touching side
' pairs one of this piece's three fixed numbers with the neighbour's number, and those pairs are
' written into a new calculseul form as exercises for the current operation.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Shared form fields carry the state between the passes: couleur1 and chiffre are keys handed
    ''' to couleur_triangle and chiffrage, and the code reads couleur, chiffred, chiffreg and
    ''' chiffreb right after those calls. Every early Exit Sub leaves before the result form is
    ''' built and before the counter is bumped.
    ''' </summary>
    Private Sub triangle4_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_4.MouseUpEvent
        ' The right button (2) hides this piece and shows triangle4_5 in front. The rest of the
        ' handler does not run.
        If e.button = 2 Then
            triangle4_4.Visible = False
            triangle4_5.Visible = True
            triangle4_5.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears _mouseDown; any other button that is not 2 still runs all the
        ' placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The flags are reset on every release. trg1, trg2 and trg3 record which of the three
        ' anchors snapped the piece, and trdN and trhN record the extra neighbours found in that
        ' branch; the later branches test these flags to decide whether they run.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed numbers on this piece's three sides: g is the side facing a left neighbour, d the
        ' side facing a right neighbour, and h the side facing a piece above. Each one becomes the
        ' second operand of the pair built for that side.
        chiffre1g = 6 : chiffre1d = 1 : chiffre1h = 8


        '****************************calcul triangled**********************************************************
        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are scanned as anchors, so this piece (suffix 4) can
            ' never match itself here. That gives 61 × 3 candidate names, each looked up by a
            ' linear scan of Panel1.Controls.
            For b = 1 To 5 Step 2
                ' Candidate names run "triangle1_1" to "triangle61_5"; a name with no matching
                ' control is simply skipped.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed. The height test
                        ' lets the piece snap only when its Top is above socle1's top less one
                        ' piece height, so a piece dropped at or below that line is never attached
                        ' by this pass.
                        If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 removes the 8-letter "triangle" prefix:
                            ' "triangle12_3" gives "12_3", so the key becomes "coul12_3d", the d
                            ' side of the candidate.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must lie within ±10 pixels of the spot just right of the
                            ' candidate. Example: candidate at Left 100, Top 200 and this piece at
                            ' Left 135, Top 195 gives 135 − 130 = 5 and 195 − 200 = −5, both
                            ' inside the window, so it matches.
                            If triangle4_4.Top - ctrl.Top <= 10 And triangle4_4.Top - ctrl.Top >= -10 And (triangle4_4.Left - (ctrl.Left + 30) <= 10 And triangle4_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' The candidate's d side is accepted only for colour codes 2 or 4.
                                ' The other two sides accept 3 or 4 (g side) and 1 or 4 (b side),
                                ' so 4 is the one code every side accepts.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre names the same side whose colour was just checked,
                                    ' and chiffred is read right after chiffrage() as that side's
                                    ' number.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters. The neighbour passes
                                    ' below compare positions with "=", not with the ±10 window,
                                    ' so a piece left a few pixels off would find no neighbours.
                                    triangle4_4.Top = ctrl.Top
                                    triangle4_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, using the same Enabled
                                    ' = False test these loops apply to other pieces.
                                    triangle4_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near but wrongly coloured anchor sends the piece home and
                                    ' ends the handler. Enabled is left alone because the piece
                                    ' was not disabled yet on this path.
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    ' Leaving here skips the right-hand and upper anchor branches
                                    ' too, so a bad colour match on the left anchor is final for
                                    ' this release.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '********************calcul triangleg ****************************************************************
        If trg1 = 1 Then

            ' Runs only after a left-anchor snap, looking for a placed piece whose Left is exactly
            ' 30 more than this piece at the same Top.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For a right-hand neighbour the key uses its g side, the side
                                ' that faces this piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match, no tolerance. Example: after snapping to Left 130,
                                ' Top 200, only a placed piece at Left 160, Top 200 qualifies.
                                If triangle4_4.Left + 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then

                                    ' Colour codes 3 or 4 are accepted on a g side; anything else
                                    ' undoes the whole placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d to fill the
                                        ' second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing a snap also re-enables the piece, because the
                                        ' anchor step had already disabled it. Without this it
                                        ' would stay stuck at its home position as if placed.
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        triangle4_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '***************************calcul triangleh*******************************************
        If trg1 = 1 Then
            ' Looks for a placed piece directly above: Top exactly 53 less and the same Left.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The upper neighbour's b side is the one that faces this piece's
                                ' h side.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a piece at Top 200, Left 130 matches only a placed
                                ' piece at Top 147, Left 130.
                                If triangle4_4.Top - 53 = ctrl3.Top And triangle4_4.Left = ctrl3.Left Then
                                    ' Colour codes 1 or 4 are accepted on a b side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is later paired with chiffre1h in the third
                                        ' exercise row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        ' Same undo as for the right neighbour: go home,
                                        ' re-enable, and show no exercise form.
                                        triangle4_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '*********************************enabled = true tri non utilise ************************************************
        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 are scanned here to reject a snap onto a spot another
            ' even-numbered piece already holds. The test runs after the anchor search whether or
            ' not a snap happened, and before any form is shown.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the piece from matching itself, since it is
                            ' disabled and sits at these exact coordinates after a snap.
                            If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then
                                triangle4_4.Enabled = True
                                triangle4_4.Top = triangle4_1.Top
                                triangle4_4.Left = triangle4_1.Left
                                triangle4_4.Enabled = True
                                ' Leaving here means no form and no counter update for a drop onto
                                ' an occupied spot.
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next


        'resultat***************************************************
        If trg1 = 1 Then
            ' A new calculseul form is created for each successful placement, and earlier forms
            ' are not reused.
            Dim calculseul1 As New calculseul

            ' The form is shown before its labels are filled, so the texts are set on a form that
            ' is already visible.
            calculseul1.Show()
            ' Slot 1 holds the left neighbour's d number and slot 2 this piece's g number;
            ' together they are the operands of the first exercise.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the expected result is never
                ' negative. Example: 3 and 6 are written as 6 − 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds before each draw. Int(2 * Rnd() + 1) is 1 or 2 because Rnd()
                ' is below 1; for example, Rnd() = 0.7 gives Int(2.4) = 2, which puts this piece's
                ' number first.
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
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first, as subtraction does. Whether the
                ' quotient is whole is not checked here.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If

            ' The second row is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's g number with this piece's d number, using the same ordering rules per
            ' operation.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' The third row uses the upper neighbour's b number against this piece's h number.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' With no right-hand neighbour the second row shows "/" and its answer box is
            ' disabled, so the user cannot type into it.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"

                calculseul1.resultat2.Enabled = False
            End If

            ' Same placeholder handling for the third row when nothing sits above.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"

                calculseul1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are empty, leaving a single
            ' exercise with no sum to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre and " x" as a prefix
            ' label. Rows 3 to 6 get one only when their neighbour exists.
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
        '***************fin***********************************
        If trg1 = 0 Then

            '****************************calcul triangleg**********************************************************
            For a = 1 To 61
                ' Second anchor, tried only when no left anchor snapped: a placed piece on the
                ' right, with this piece dropped about 30 pixels to its left.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The key uses the candidate's g side, which faces this piece's d
                                ' side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: candidate at Left 200, Top 100 and this piece at Left
                                ' 165, Top 108 gives 165 − 170 = −5 and 108 − 100 = 8, both inside
                                ' ±10, so the piece snaps to Left 170, Top 100.
                                If triangle4_4.Top - ctrl.Top <= 10 And triangle4_4.Top - ctrl.Top >= -10 And triangle4_4.Left - (ctrl.Left - 30) <= 10 And triangle4_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A right-hand anchor accepts g-side colours 3 or 4, the same
                                    ' rule the first branch applies to a right-hand neighbour.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of this branch's
                                        ' first row, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle4_4.Top = ctrl.Top
                                        triangle4_4.Left = ctrl.Left - 30
                                        triangle4_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        ' Rejected without re-enabling, since the piece was not
                                        ' yet disabled on this path.
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '********************calcul triangled ****************************************************************
            If trg2 = 1 Then

                ' After a right-hand anchor, looks for a placed piece exactly 30 pixels to the
                ' left at the same Top.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The left neighbour's d side faces this piece's g side.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: after snapping to Left 170, Top 100, only a piece
                                    ' at Left 140, Top 100 matches.
                                    If triangle4_4.Left - 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d fills the second row against chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            ' The piece was disabled at the snap, so undoing must
                                            ' re-enable it.
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '***************************calcul triangleh*******************************************
            If trg2 = 1 Then
                ' Upper neighbour test, the same as in the first branch: Top 53 less, same Left,
                ' b-side colour 1 or 4.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle4_4.Top - 53 = ctrl3.Top And triangle4_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' Writes the same chiffre4b field the first branch
                                            ' uses; only one branch runs per release, so the value
                                            ' is not mixed up.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            ' Undo the right-anchor snap on an upper colour
                                            ' mismatch.
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '*********************************enabled = true tri non utilise ************************************************
            For h = 1 To 61
                ' Occupancy check repeated for the right-anchor branch, run before its form is
                ' built.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' Excludes the piece's own name, because the piece is itself a
                                ' disabled even-suffix control at this spot after snapping.
                                If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then
                                    triangle4_4.Enabled = True
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    triangle4_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            'resultat monopoly***************************************************
            If trg2 = 1 Then
                ' Separate form variable for this branch; a successful release shows only one
                ' form, because the branches are mutually exclusive.
                Dim calculseul2 As New calculseul

                calculseul2.Show()
                If operation = 1 Then
                    ' The anchor sits on the right here, so the first row pairs its g number with
                    ' this piece's d number, not the g/d pairing of the first branch.
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first for subtraction. Example: 2 and 1 are written as 2 − 1.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random order for multiplication, with 1 or 2 drawn as in the first branch.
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
                ElseIf operation = 4 Then
                    ' Division keeps the larger number first.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        ' Second row pairs the left neighbour's d number with this piece's g
                        ' number.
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
                        ' Same random swap for the second multiplication row.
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

                If trh2 = 1 Then
                    If operation = 1 Then
                        ' Third row pairs the upper neighbour's b number with this piece's h
                        ' number.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Missing left neighbour: "/" placeholders and a disabled answer box.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"

                    calculseul2.resultat2.Enabled = False
                End If

                ' Missing upper neighbour: the third row gets the same treatment.
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"

                    calculseul2.resultat3.Enabled = False
                End If

                ' The total is disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Prefix labels for the rows that were filled, as in the first branch.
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
        '******************************************fin*************************************************************************************************************************


        If trg1 = 0 And trg2 = 0 Then

            '*********************************calcul trianglea g combinaison chaine cad 3tr  ****************************************************************
            For a = 1 To 61
                ' Third anchor, tried only when neither side anchor matched: a placed piece about
                ' 53 pixels above this one's drop position.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b side faces this piece's h side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: anchor at Top 100, Left 50 and this piece at Top 160,
                                ' Left 45 gives 160 − 100 − 53 = 7 and 45 − 50 = −5, both inside
                                ' ±10, so it snaps to Top 153, Left 50.
                                If triangle4_4.Top - ctrl.Top - 53 <= 10 And triangle4_4.Top - ctrl.Top - 53 >= -10 And (triangle4_4.Left - ctrl.Left <= 10 And triangle4_4.Left - ctrl.Left >= -10) Then
                                    ' An upper anchor accepts b-side colours 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap places the piece exactly 53 below the anchor,
                                        ' which is the offset the upper-neighbour tests use.
                                        triangle4_4.Top = ctrl.Top + 53
                                        triangle4_4.Left = ctrl.Left
                                        triangle4_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' Rejected before disabling, so Enabled is left as it was.
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '********************calcul triangled g combinaison chaine cad 3tr  ****************************************************************
            If trg3 = 1 Then

                ' After an upper anchor, looks for a left neighbour at exactly Left − 30 and the
                ' same Top.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: after snapping to Left 50, Top 153, only a piece at
                                    ' Left 20, Top 153 qualifies.
                                    If triangle4_4.Left - 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in the second
                                            ' row.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            ' Undo the upper-anchor snap and re-enable the piece.
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '*****************************************calcul trianglea h combinaison chaine cad 3tr  ****************************************************************
            If trg3 = 1 Then

                ' Right neighbour test for the upper-anchor branch: Left exactly 30 more and the
                ' same Top.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' The right neighbour's g side faces this piece's d side.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_4.Left + 30 = ctrl3.Left And triangle4_4.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g, not chiffre4b, holds the third-row value
                                            ' in this branch, because the third row here is a side
                                            ' pairing rather than an upper one.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            ' Re-enable on undo, as in the other neighbour checks.
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*********************************enabled = true tri non utilise ************************************************
            For h = 1 To 61
                ' Occupancy check for the upper-anchor branch, run before the form is built.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' Self-exclusion by name, as in the earlier checks.
                                If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then
                                    triangle4_4.Enabled = True
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    triangle4_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            'resultat monopoly***************************************************
            If trg3 = 1 Then
                ' Form for the upper-anchor placement, filled the same way as the others but with
                ' a different pairing for each row.
                Dim calculseul4 As New calculseul
                calculseul4.Show()

                If operation = 1 Then
                    ' First row pairs the upper anchor's b number with this piece's h number.
                    calculseul4.chiffre1.Text = chiffre2b
                    calculseul4.chiffre2.Text = chiffre1h
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction keeps the result non-negative by writing the larger value first.
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, 1 or 2 as before.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division puts the larger number first.
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Second row pairs the left neighbour's d number with this piece's g
                        ' number.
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
                        ' Third row pairs the right neighbour's g number with this piece's d
                        ' number.
                        calculseul4.chiffre5.Text = chiffre4g
                        calculseul4.chiffre6.Text = chiffre1d
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = ":"
                    End If
                End If

                ' No left neighbour: placeholders and a disabled answer box for row two.
                If trd3 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"

                    calculseul4.resultat2.Enabled = False
                End If

                ' No right neighbour: the same treatment for row three.
                If trh3 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"

                    calculseul4.resultat3.Enabled = False
                End If

                ' Total disabled only when both side rows are empty.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If

                ' Prefix labels appear only on the rows that hold an exercise.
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
        '*********************************fin chaine *************************************************************
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor matched at all: the piece goes back to triangle4_1's position. Its Enabled
            ' state is not touched, because nothing disabled it.
            triangle4_4.Top = triangle4_1.Top
            triangle4_4.Left = triangle4_1.Left

        End If

        ' The counter grows only on a completed placement that no colour check or occupancy check
        ' undid, since those paths leave the handler early.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
