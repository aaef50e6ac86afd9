' Handles the release of the draggable piece triangle1_4 on Panel1. It tries to fit the piece
' against pieces already placed and, on success, opens a calculseul form holding pairs of edge
' numbers. Three placements are tried in order: to the right of a placed piece, to its left, then
' below it. Each is tried only if the earlier ones did not snap. After a snap, up to two more
' placed neighbours are found by exact position, and any neighbour whose colour does not match
' sends the piece back to triangle1_1's position and ends the handler. The handler shares
' form-level fields with couleur_triangle and chiffrage: it writes couleur1 or chiffre before each
' call and reads couleur or chiffred, chiffreg or chiffreb after. Disabled controls are treated as
' placed pieces.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle1_4. Apart from the right-button swap, it ends in
    ''' one of three ways. The piece may snap, be disabled, raise the counter and show a calculseul
    ''' form. It may go back to triangle1_1's position because no placement snapped. Or it may go
    ''' back there early through an Exit Sub on a colour mismatch or an occupied spot, with no form
    ''' and no count.
    ''' </summary>
    Private Sub triangle1_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_4.MouseUpEvent


        ' The right button swaps triangle1_4 for triangle1_5. The snap logic below does not run
        ' after the swap.
        If e.button = 2 Then

            triangle1_4.Visible = False

            triangle1_5.Visible = True

            ' BringToFront places triangle1_5 above the other controls in its container, so it is
            ' drawn on top and receives the next clicks.
            triangle1_5.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears the drag flag; a release with any other non-right button
        ' still runs the snap logic below and leaves _mouseDown as it was.
        If e.button = 1 Then

            _mouseDown = False


        End If

        ' All nine flags are cleared on each release so that a result from an earlier drop cannot
        ' leak in. trg1, trg2 and trg3 record which of the three placements snapped, and the trd
        ' and trh flags with the same number record whether that placement's second and third
        ' neighbours matched.
        trg1 = 0

        trd1 = 0

        trh1 = 0

        trg2 = 0

        trd2 = 0

        trh2 = 0

        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' Fixed numbers for triangle1_4's own three sides; each is paired with the number read
        ' from a touching neighbour when the calculseul rows are filled. For example, after a
        ' right-side snap with operation 1, row 1 shows chiffre2d and 6.
        chiffre1g = 6

        chiffre1d = 5

        chiffre1h = 3

        ' First attempt: place triangle1_4 just to the right of a placed piece. Only names with
        ' suffix 1, 3 or 5 are tried, giving 61 × 3 = 183 names, each compared against every
        ' control in Panel1. Names with no matching control are skipped.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' Only disabled controls count as placed pieces. Snapping is tried only
                        ' while triangle1_4's top is above socle1 by more than triangle1_1's
                        ' height, so a piece dropped lower is never snapped by any of the three
                        ' scans.
                        If ctrl.Enabled = False And triangle1_4.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d"; the
                            ' length 12 only caps the slice.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"


                            ' couleur is read right after this call, so the call is expected to
                            ' leave in couleur the value for the key now held in couleur1.
                            couleur_triangle()


                            ' Tolerance of 10 px each way around the spot 30 px right of ctrl.
                            ' Example: ctrl at Left 100, Top 200 and triangle1_4 released at Left
                            ' 135, Top 195 gives 135 − 130 = 5 and 195 − 200 = −5, both in range,
                            ' so it snaps to Left 130, Top 200. A release at Left 141 gives 11 and
                            ' is ignored.
                            If triangle1_4.Top - ctrl.Top <= 10 And triangle1_4.Top - ctrl.Top >= -10 And triangle1_4.Left - (ctrl.Left + 30) <= 10 And triangle1_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' A right-side snap accepts only couleur 2 or 4. Any other value
                                ' for a piece within range rejects the drop at once, even if a
                                ' later control in the scan would have matched.
                                If couleur = 2 Or couleur = 4 Then


                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"




                                    ' chiffrage works from the key in chiffre, and its result for
                                    ' this side is taken from chiffred just after.
                                    chiffrage()


                                    chiffre2d = chiffred


                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' checks below use exact equality (Left + 30, Top − 53), which
                                    ' a loosely dropped position would rarely satisfy.
                                    triangle1_4.Top = ctrl.Top

                                    triangle1_4.Left = ctrl.Left + 30

                                    ' Disabling marks triangle1_4 as placed, the same mark the
                                    ' scans look for on other pieces; this is why the
                                    ' occupied-spot check below has to exclude triangle1_4 by
                                    ' name.
                                    triangle1_4.Enabled = False

                                    trg1 = 1


                                Else

                                    ' Colour mismatch: the piece goes back to triangle1_1's
                                    ' current position and the handler ends, so no form opens and
                                    ' the counter is not raised.
                                    triangle1_4.Top = triangle1_1.Top

                                    triangle1_4.Left = triangle1_1.Left
                                    Exit Sub


                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Second neighbour for a right-side snap: a placed piece with suffix 1, 3 or 5 exactly 30
        ' px to the right on the same row, checked through its "g" key.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"


                                couleur_triangle()

                                ' Exact match only. Example: triangle1_4 snapped at Left 130, Top
                                ' 200 needs ctrl2 at Left 160, Top 200; Left 161 does not count.
                                If triangle1_4.Left + 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then


                                    ' This side accepts couleur 3 or 4, and the number comes back
                                    ' in chiffreg.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"


                                        chiffrage()


                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' Rejecting after a snap also sets Enabled back to True,
                                        ' undoing the disable done when the piece snapped.
                                        triangle1_4.Top = triangle1_1.Top

                                        triangle1_4.Left = triangle1_1.Left

                                        triangle1_4.Enabled = True


                                        Exit Sub

                                    End If


                                End If


                            End If

                        End If

                    Next

                Next

            Next

        End If


        ' Third neighbour for a right-side snap: a placed piece exactly 53 px higher at the same
        ' Left, checked through its "b" key. This runs whether or not the second neighbour
        ' matched.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"


                                couleur_triangle()

                                ' Example: triangle1_4 at Top 253, Left 130 needs ctrl3 at Top
                                ' 200, Left 130.
                                If triangle1_4.Top - 53 = ctrl3.Top And triangle1_4.Left = ctrl3.Left Then


                                    ' This side accepts couleur 1 or 4, and the number comes back
                                    ' in chiffreb.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()


                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle1_4.Top = triangle1_1.Top

                                        triangle1_4.Left = triangle1_1.Left

                                        triangle1_4.Enabled = True


                                        Exit Sub

                                    End If


                                End If

                            End If


                        End If

                    Next

                Next

            Next


        End If
        ' Occupied-spot check on pieces with suffix 2, 4 or 6. If another placed piece already
        ' sits at triangle1_4's exact position, the drop is undone and the handler ends before any
        ' form or count. It runs even when nothing snapped. triangle1_4 is excluded by name
        ' because it is itself in this set and is disabled after a snap.
        For h = 1 To 61 Step 1

            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then


                                triangle1_4.Enabled = True

                                triangle1_4.Top = triangle1_1.Top
                                triangle1_4.Left = triangle1_1.Left

                                triangle1_4.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next


            Next

        Next

        ' A new calculseul form is created and shown for each successful right-side drop. Its rows
        ' are filled after Show: row 1 is always filled, and rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then

            Dim calcul As New calculseul

            calcul.Show()

            ' operation picks the sign written into the form: 1 gives "+", 2 gives "-", 3 gives
            ' "x" and 4 gives ":". For any other value nothing is written into row 1.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d

                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' Subtraction puts the greater value first. Example: chiffre2d 4 and chiffre1g 6
                ' are shown as 6 − 4, not 4 − 6.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d

                    calcul.chiffre2.Text = chiffre1g


                Else

                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()

                ' Int(2 * Rnd() + 1) is 1 or 2, since Rnd returns a value from 0 up to but not
                ' including 1. For example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2d

                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d


                End If

                calcul.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division also puts the greater value first. Example: chiffre2d 2 and chiffre1g 6
                ' are shown as 6 : 2.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d

                    calcul.chiffre2.Text = chiffre1g


                Else

                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"


            End If

            ' Row 2 pairs the second neighbour's chiffre3g with triangle1_4's chiffre1d, using the
            ' same ordering rule per operation as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g

                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = chiffre3g

                        calcul.chiffre4.Text = chiffre1d

                        calcul.signe2.Text = "-"
                    Else

                        calcul.chiffre3.Text = chiffre1d

                        calcul.chiffre4.Text = chiffre3g

                        calcul.signe2.Text = "-"

                    End If

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul.chiffre3.Text = chiffre3g

                        calcul.chiffre4.Text = chiffre1d

                    Else

                        calcul.chiffre3.Text = chiffre1d

                        calcul.chiffre4.Text = chiffre3g


                    End If


                    calcul.signe2.Text = "x"


                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then


                        calcul.chiffre3.Text = chiffre3g

                        calcul.chiffre4.Text = chiffre1d


                    Else


                        calcul.chiffre3.Text = chiffre1d

                        calcul.chiffre4.Text = chiffre3g

                    End If


                    calcul.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with triangle1_4's chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4b

                    calcul.chiffre6.Text = chiffre1h

                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        calcul.chiffre5.Text = chiffre4b

                        calcul.chiffre6.Text = chiffre1h


                    Else

                        calcul.chiffre5.Text = chiffre1h

                        calcul.chiffre6.Text = chiffre4b

                    End If


                    calcul.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then

                        calcul.chiffre5.Text = chiffre4b

                        calcul.chiffre6.Text = chiffre1h


                    Else

                        calcul.chiffre5.Text = chiffre1h

                        calcul.chiffre6.Text = chiffre4b


                    End If


                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then


                        calcul.chiffre5.Text = chiffre4b

                        calcul.chiffre6.Text = chiffre1h


                    Else


                        calcul.chiffre5.Text = chiffre1h

                        calcul.chiffre6.Text = chiffre4b


                    End If

                    calcul.signe3.Text = ":"


                End If


            End If

            ' Rows with no matching neighbour show "/" and their result box is disabled, so only
            ' existing rows can be answered.
            If trd1 = 0 Then

                calcul.chiffre3.Text = "/"

                calcul.chiffre4.Text = "/"

                calcul.resultat2.Text = "/"

                calcul.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calcul.chiffre5.Text = "/"

                calcul.chiffre6.Text = "/"

                calcul.resultat3.Text = "/"

                calcul.resultat3.Enabled = False

            End If


            ' When neither extra row exists, the total box is also disabled and row 1 stands
            ' alone.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"

                calcul.total.Enabled = False

            End If

            ' With chiffremultiple = 1, each filled row gets a nombrechiffre & " x" label beside
            ' both operands; rows shown as "/" are left without it.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " x"

                calcul.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then


                    calcul.m3.Text = nombrechiffre & " x"

                    calcul.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then


                    calcul.m5.Text = nombrechiffre & " x"

                    calcul.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If

        ' Second attempt, made only if the right-side scan did not snap: place triangle1_4 just to
        ' the left of a placed piece, checked through that piece's "g" key.
        If trg1 = 0 Then


            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle1_4.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()


                                ' The same ±10 px tolerance, now around the spot 30 px left of
                                ' ctrl. Example: ctrl at Left 100, Top 200 and a release at Left
                                ' 75, Top 204 gives 75 − 70 = 5 and 4, so the piece snaps to Left
                                ' 70, Top 200.
                                If triangle1_4.Top - ctrl.Top <= 10 And triangle1_4.Top - ctrl.Top >= -10 And triangle1_4.Left - (ctrl.Left - 30) <= 10 And triangle1_4.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"


                                        chiffrage()

                                        chiffre2g = chiffreg


                                        triangle1_4.Top = ctrl.Top

                                        triangle1_4.Left = ctrl.Left - 30

                                        triangle1_4.Enabled = False

                                        trg2 = 1

                                        ' gauche is set to 1 only on this path and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else

                                        triangle1_4.Top = triangle1_1.Top

                                        triangle1_4.Left = triangle1_1.Left
                                        Exit Sub


                                    End If

                                End If
                            End If


                        End If

                    Next

                Next
            Next

            ' Second neighbour for a left-side snap: a placed piece exactly 30 px further left on
            ' the same row, checked through its "d" key with couleur 2 or 4. Its number goes to
            ' chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()

                                    If triangle1_4.Left - 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle1_4.Top = triangle1_1.Top

                                            triangle1_4.Left = triangle1_1.Left

                                            triangle1_4.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If


                            End If

                        Next
                    Next

                Next

            End If

            ' Third neighbour for a left-side snap, with the same rule as on the right-side path:
            ' exactly 53 px higher at the same Left, "b" key, couleur 1 or 4.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()


                                    If triangle1_4.Top - 53 = ctrl3.Top And triangle1_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle1_4.Top = triangle1_1.Top

                                            triangle1_4.Left = triangle1_1.Left

                                            triangle1_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If


                                End If


                            End If

                        Next

                    Next

                Next

            End If

            ' The occupied-spot check again for the left-side path; a hit undoes the snap and ends
            ' the handler before the form is built.
            For h = 1 To 61 Step 1

                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                    triangle1_4.Enabled = True

                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left

                                    triangle1_4.Enabled = True

                                    Exit Sub

                                End If
                            End If


                        End If

                    Next


                Next

            Next

            ' Form for a left-side drop: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g

                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' Greater first: chiffre2g 7 against chiffre1d 5 gives 7 − 5, while chiffre2g
                    ' 3 gives 5 − 3.
                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g

                        calcul.chiffre2.Text = chiffre1d


                    Else

                        calcul.chiffre1.Text = chiffre1d

                        calcul.chiffre2.Text = chiffre2g

                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Random order of the two factors, with mul 1 or 2 as in the right-side path.
                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2g

                        calcul.chiffre2.Text = chiffre1d

                    Else

                        calcul.chiffre1.Text = chiffre1d

                        calcul.chiffre2.Text = chiffre2g


                    End If

                    calcul.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g

                        calcul.chiffre2.Text = chiffre1d


                    Else

                        calcul.chiffre1.Text = chiffre1d

                        calcul.chiffre2.Text = chiffre2g

                    End If

                    calcul.signe1.Text = ":"

                End If


                ' Row 2 for the left-side path uses chiffre3d against chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d

                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d

                            calcul.chiffre4.Text = chiffre1g

                            calcul.signe2.Text = "-"

                        Else

                            calcul.chiffre3.Text = chiffre1g

                            calcul.chiffre4.Text = chiffre3d

                            calcul.signe2.Text = "-"

                        End If

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d

                            calcul.chiffre4.Text = chiffre1g

                        Else

                            calcul.chiffre3.Text = chiffre1g

                            calcul.chiffre4.Text = chiffre3d


                        End If


                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d

                            calcul.chiffre4.Text = chiffre1g


                        Else


                            calcul.chiffre3.Text = chiffre1g

                            calcul.chiffre4.Text = chiffre3d

                        End If


                        calcul.signe2.Text = ":"

                    End If


                End If

                ' Row 3 uses chiffre4b, the same field the right-side path fills, against
                ' chiffre1h.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4b

                        calcul.chiffre6.Text = chiffre1h

                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            calcul.chiffre5.Text = chiffre4b

                            calcul.chiffre6.Text = chiffre1h


                        Else

                            calcul.chiffre5.Text = chiffre1h

                            calcul.chiffre6.Text = chiffre4b

                        End If


                        calcul.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4b

                            calcul.chiffre6.Text = chiffre1h


                        Else

                            calcul.chiffre5.Text = chiffre1h

                            calcul.chiffre6.Text = chiffre4b


                        End If


                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then


                            calcul.chiffre5.Text = chiffre4b

                            calcul.chiffre6.Text = chiffre1h


                        Else


                            calcul.chiffre5.Text = chiffre1h

                            calcul.chiffre6.Text = chiffre4b


                        End If

                        calcul.signe3.Text = ":"


                    End If


                End If

                ' Missing rows get placeholders and disabled boxes, as in the right-side path.
                If trd2 = 0 Then

                    calcul.chiffre3.Text = "/"

                    calcul.chiffre4.Text = "/"

                    calcul.resultat2.Text = "/"

                    calcul.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calcul.chiffre5.Text = "/"

                    calcul.chiffre6.Text = "/"


                    calcul.resultat3.Text = "/"

                    calcul.resultat3.Enabled = False

                End If


                If trd2 = 0 And trh2 = 0 Then

                    calcul.total.Text = "/"

                    calcul.total.Enabled = False

                End If

                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"

                    calcul.m2.Text = nombrechiffre & " x"


                    If trd2 = 1 Then

                        calcul.m3.Text = nombrechiffre & " x"

                        calcul.m4.Text = nombrechiffre & " x"


                    End If

                    If trh2 = 1 Then

                        calcul.m5.Text = nombrechiffre & " x"

                        calcul.m6.Text = nombrechiffre & " x"


                    End If

                End If

            End If

        End If


        ' Third attempt, made only if neither side snapped: place triangle1_4 53 px below a placed
        ' piece, matched through that piece's "b" key.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle1_4.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"


                                couleur_triangle()

                                ' Example: ctrl at Top 200, Left 100 and a release at Top 258,
                                ' Left 95 gives 258 − 200 − 53 = 5 and −5, so the piece snaps to
                                ' Top 253, Left 100.
                                If triangle1_4.Top - ctrl.Top - 53 <= 10 And triangle1_4.Top - ctrl.Top - 53 >= -10 And triangle1_4.Left - ctrl.Left <= 10 And triangle1_4.Left - ctrl.Left >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"


                                        chiffrage()


                                        ' chiffre2b holds the upper piece's number and is paired
                                        ' with chiffre1h in row 1. Top is set to ctrl.Top + 53,
                                        ' the same offset the tolerance test measures against.
                                        chiffre2b = chiffreb
                                        triangle1_4.Top = ctrl.Top + 53
                                        triangle1_4.Left = ctrl.Left
                                        triangle1_4.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle1_4.Top = triangle1_1.Top

                                        triangle1_4.Left = triangle1_1.Left
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Neighbour 30 px to the left on the new row, checked through its "d" key. Its number
            ' goes to chiffre3d, the same field the left-side path uses.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If triangle1_4.Left - 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()


                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle1_4.Top = triangle1_1.Top

                                            triangle1_4.Left = triangle1_1.Left

                                            triangle1_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If


                                End If


                            End If

                        Next

                    Next

                Next

            End If

            ' Neighbour 30 px to the right on the new row, checked through its "g" key with
            ' couleur 3 or 4. Its number goes to chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()


                                    If triangle1_4.Left + 30 = ctrl3.Left And triangle1_4.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle1_4.Top = triangle1_1.Top

                                            triangle1_4.Left = triangle1_1.Left

                                            triangle1_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If


                                End If


                            End If

                        Next

                    Next

                Next

            End If


            ' The occupied-spot check for the below path; a hit undoes the snap and ends the
            ' handler.
            For h = 1 To 61 Step 1

                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                    triangle1_4.Enabled = True

                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left

                                    triangle1_4.Enabled = True

                                    Exit Sub

                                End If
                            End If


                        End If

                    Next


                Next

            Next

            ' Form for a drop below: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2b

                    calcul.chiffre2.Text = chiffre1h

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' Example: chiffre2b 2 against chiffre1h 3 is shown as 3 − 2.
                    If chiffre2b > chiffre1h Then

                        calcul.chiffre1.Text = chiffre2b

                        calcul.chiffre2.Text = chiffre1h


                    Else

                        calcul.chiffre1.Text = chiffre1h

                        calcul.chiffre2.Text = chiffre2b

                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2b

                        calcul.chiffre2.Text = chiffre1h

                    Else

                        calcul.chiffre1.Text = chiffre1h

                        calcul.chiffre2.Text = chiffre2b


                    End If

                    calcul.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        calcul.chiffre1.Text = chiffre2b

                        calcul.chiffre2.Text = chiffre1h


                    Else

                        calcul.chiffre1.Text = chiffre1h

                        calcul.chiffre2.Text = chiffre2b

                    End If

                    calcul.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d

                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d

                            calcul.chiffre4.Text = chiffre1g

                            calcul.signe2.Text = "-"

                        Else

                            calcul.chiffre3.Text = chiffre1g

                            calcul.chiffre4.Text = chiffre3d

                            calcul.signe2.Text = "-"

                        End If

                    ElseIf operation = 3 Then

                        ' mul is 1 or 2, and 2 puts chiffre1g first.
                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d

                            calcul.chiffre4.Text = chiffre1g

                        Else

                            calcul.chiffre3.Text = chiffre1g

                            calcul.chiffre4.Text = chiffre3d


                        End If


                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d

                            calcul.chiffre4.Text = chiffre1g


                        Else


                            calcul.chiffre3.Text = chiffre1g

                            calcul.chiffre4.Text = chiffre3d

                        End If


                        calcul.signe2.Text = ":"

                    End If


                End If

                ' Row 3 for the below path uses chiffre4g against chiffre1d, with the greater
                ' first for subtraction and division.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d


                        Else

                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If


                        calcul.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d


                        Else

                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g


                        End If


                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then


                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else

                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = ":"


                    End If


                End If

                ' Missing rows show "/" and their result boxes are disabled; the total goes the
                ' same way only when both rows are missing.
                If trd3 = 0 Then

                    calcul.chiffre3.Text = "/"

                    calcul.chiffre4.Text = "/"

                    calcul.resultat2.Text = "/"

                    calcul.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    calcul.chiffre5.Text = "/"

                    calcul.chiffre6.Text = "/"


                    calcul.resultat3.Text = "/"

                    calcul.resultat3.Enabled = False

                End If


                If trd3 = 0 And trh3 = 0 Then

                    calcul.total.Text = "/"

                    calcul.total.Enabled = False

                End If

                ' The same label rule as the other two paths: labels are written only for rows
                ' that exist.
                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"

                    calcul.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then

                        calcul.m3.Text = nombrechiffre & " x"

                        calcul.m4.Text = nombrechiffre & " x"


                    End If

                    If trh3 = 1 Then

                        calcul.m5.Text = nombrechiffre & " x"

                        calcul.m6.Text = nombrechiffre & " x"


                    End If

                End If

            End If

        End If

        ' No placement snapped, either because the piece was too far from every placed piece or
        ' because it was dropped too low. The piece returns to triangle1_1's position, and Enabled
        ' is left alone since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle1_4.Top = triangle1_1.Top

            triangle1_4.Left = triangle1_1.Left


        End If

        ' At most one of the three flags can be 1, since each later attempt runs only when the
        ' earlier ones failed. A successful drop therefore raises compteurtriangle by exactly one
        ' and shows the new value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle


        End If


    End Sub

End Class
