Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle37_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_1.MouseUpEvent

        ' A right-button release hides this tile and shows triangle37_2 in front of it. The handler
        ' leaves here, so the snap logic below does not run.
        If e.button = 2 Then
            ' Only one tile of the pair is visible after the swap, but each keeps its own Top and
            ' Left, which matters because every refused drop below moves triangle37_1 back to
            ' triangle37_2's coordinates.
            triangle37_1.Visible = False
            triangle37_2.Visible = True
            ' BringToFront lifts triangle37_2 to the top of its container's z-order, so no other
            ' tile covers it after the swap.
            triangle37_2.BringToFront()
            Exit Sub
        End If

        ' A left-button release only clears _mouseDown. The placement checks below run for any
        ' button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every release starts from cleared flags. Index 1, 2 and 3 belong to the three anchoring
        ' branches (tile right of, left of, or above a placed tile). trgN records that an anchor
        ' was found, trdN a neighbour beside the tile, trhN a neighbour below it. The later tests
        ' read only these flags, so values left from a previous drop would open a form or bump the
        ' counter wrongly.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed numbers for this tile's own edges. chiffre1g is paired with a neighbour's d
        ' number, chiffre1d with a neighbour's g number, and chiffre1b with an h number, whether
        ' that tile sits below or, in branch 3, is the anchor itself.
        chiffre1g = 7 : chiffre1d = 4 : chiffre1b = 1

        ' Branch 1 looks for an anchor so that triangle37_1 ends up 30 pixels to its right. Each
        ' candidate name (61 numbers × 3 even suffixes = 183 names) is matched by a full pass over
        ' Panel1.Controls, so every scan of this kind walks the whole panel 183 times.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Only names ending in _2, _4 or _6 are built here, so odd-suffixed tiles,
                ' triangle37_1 included, can never serve as an anchor.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled is how a placed tile is recognised throughout this handler. The
                        ' anchor must also have a Top above socle1.Top minus triangle1_1's height;
                        ' tiles with a Top at or below that line are ignored as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle". For
                            ' example, triangle12_4 gives couleur1 = "coul12_4d". The d suffix
                            ' picks the anchor's right-hand edge, the one that meets
                            ' triangle37_1's left side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' before it and the colour test must follow it.
                            Call couleur_triangle()
                            ' The snap tolerance is ±10 pixels on both axes around the spot 30
                            ' pixels right of the anchor. Example: with the anchor at Left 100,
                            ' Top 200, a release at Left 137, Top 195 gives 137 − 130 = 7 and 195
                            ' − 200 = −5, both in range, so the tile snaps. A release at Left 145
                            ' gives 15 and does not match.
                            If triangle37_1.Top - ctrl.Top <= 10 And _
                            triangle37_1.Top - ctrl.Top >= -10 And _
                            triangle37_1.Left - (ctrl.Left + 30) <= 10 And _
                            triangle37_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 1 and 4 accept this edge. Any other code on an
                                ' anchor that is within tolerance refuses the drop outright, and
                                ' the handler returns without trying branches 2 or 3.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre passes the same edge name to chiffrage, and chiffred
                                    ' is read straight after it, so the assignment, the call and
                                    ' the read must stay in this order.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    Call chiffrage()
                                    ' chiffre2d is the anchor's number for row 1 of the exercise
                                    ' form, later paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The tile lands exactly on the snap point. That is what lets
                                    ' the neighbour checks below use exact equality instead of a
                                    ' tolerance. Disabling it then marks it as placed.
                                    triangle37_1.Top = ctrl.Top
                                    triangle37_1.Left = ctrl.Left + 30
                                    triangle37_1.Enabled = False
                                    ' trg1 = 1 unlocks the neighbour scans and the form for this
                                    ' branch, and it keeps branches 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' Refusal path: the tile jumps back to triangle37_2's
                                    ' position, no form opens and the counter is not touched.
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' This check runs only after an anchor was found. A placed even-suffixed tile must sit
        ' exactly 30 pixels right of the snapped tile at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' Unlike the anchor scan, this scan applies no socle1 height limit; only the
                    ' Enabled state and the exact position matter.
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix picks that neighbour's left-hand edge, the one
                                ' facing triangle37_1's right side. Colour codes 3 or 4 accept it.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                If triangle37_1.Left + 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        Call chiffrage()
                                        ' chiffre3g becomes row 2's neighbour number, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A wrong colour here also undoes the branch 1 snap. The
                                        ' tile goes back to triangle37_2's spot and is re-enabled,
                                        ' because the snap had disabled it.
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        triangle37_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Below-neighbour check: a placed even-suffixed tile exactly 53 pixels lower at the same
        ' Left. Its h edge, with colour code 2 or 4, fills chiffre4h for row 3 and sets trh1. Any
        ' other code undoes the placement as above.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                ' Exact equality, for example a snapped tile at Top 200, Left 130
                                ' needs the lower tile at Top 253, Left 130.
                                If triangle37_1.Top + 53 = ctrl3.Top And triangle37_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        triangle37_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This runs whatever branch 1 found, even with no anchor. If any placed tile ending in _1,
        ' _3 or _5 occupies exactly the same Top and Left as triangle37_1, the drop is refused.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle37_1 is itself odd-suffixed
                            ' and disabled after a snap, so without it the tile would match its
                            ' own position and always be refused.
                            If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And ctrl4.Name <> "triangle37_1" Then
                                ' The refusal comes after the neighbour flags were set but before
                                ' any form opens or the counter moves. The flags it leaves behind
                                ' are cleared by the reset on the next release.
                                triangle37_1.Enabled = True
                                triangle37_1.Top = triangle37_2.Top
                                triangle37_1.Left = triangle37_2.Left
                                triangle37_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next


        If trg1 = 1 Then
            ' A new calculseul form is made for each successful placement and shown before its
            ' fields are filled. It is held only in this local variable.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' Row 1 always exists in this branch: the anchor's chiffre2d against this tile's
            ' chiffre1g. With operation 1 the anchor number comes first; 2 and 4 put the greater
            ' value first; 3 picks the order at random. Any other operation value leaves the row
            ' and its sign untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The greater value goes first according to the > comparison; on a tie the Else
                ' side puts chiffre1g first, which shows the same pair. Example: chiffre2d = 3 and
                ' chiffre1g = 7 shows 7 − 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Since Rnd returns a value in [0,
                ' 1), Int(2 * Rnd() + 1) is 1 or 2, and that choice only swaps the display order
                ' of the two factors.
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
                ' Division uses the same greater-first order as subtraction and shows ":" as its
                ' sign.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found: chiffre3g against
            ' chiffre1d, with the same per-operation ordering as row 1.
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
            ' Row 3 uses the tile below: chiffre4h against chiffre1b, under the same ordering
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If


            ' A row without a neighbour shows "/" in both operands and its result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            ' The same treatment applies to row 3 when no tile was found below.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' When only row 1 is filled, the total field also shows "/" and is disabled. Row 1
            ' keeps its own result box.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its pair of m labels: m1/m2 for row 1, m3/m4 for row 2, m5/m6 for row 3. For
            ' example, nombrechiffre = 3 writes "3 x". Rows shown as "/" keep their m labels as
            ' they were.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = CStr(nombrechiffre) & " x"
                calculseul1.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = CStr(nombrechiffre) & " x"
                    calculseul1.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = CStr(nombrechiffre) & " x"
                    calculseul1.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If

        ' Branch 2 runs only when branch 1 found no anchor. It repeats the scan, but the tile
        ' snaps 30 pixels to the left of a placed even-suffixed tile, using the anchor's g edge
        ' (colour 3 or 4) and storing its number in chiffre2g.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Tolerance example: an anchor at Left 100, Top 200 gives a target
                                ' Left of 70. A release at Left 62, Top 208 gives −8 and 8, so the
                                ' tile snaps to Left 70, Top 200.
                                If triangle37_1.Top - ctrl.Top <= 10 And _
                                triangle37_1.Top - ctrl.Top >= -10 And _
                                triangle37_1.Left - (ctrl.Left - 30) <= 10 And _
                                triangle37_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' As in branch 1, a wrong colour on an anchor within tolerance
                                    ' ends the handler, so branch 3 is not tried either.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_1.Top = ctrl.Top
                                        ' The exact offset of −30 is what the left-neighbour check
                                        ' below relies on.
                                        triangle37_1.Left = ctrl.Left - 30
                                        triangle37_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, after a left-side
                                        ' snap; this handler never reads it.
                                        gauche = 1
                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Left-neighbour check for branch 2: a placed tile exactly 30 pixels further left at
            ' the same Top. Its d edge (colour 1 or 4) goes into chiffre3d and pairs with
            ' chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle37_1.Left - 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' A wrong colour undoes the snap and re-enables the
                                            ' tile, just as in branch 1.
                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The below-neighbour check matches branch 1's and also writes chiffre4h, this time
            ' raising trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle37_1.Top + 53 = ctrl3.Top And triangle37_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The same overlap refusal as in branch 1, run again because this branch may have
            ' moved the tile.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And ctrl4.Name <> "triangle37_1" Then
                                    triangle37_1.Enabled = True
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    triangle37_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form for branch 2: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b. The operation rules and "/"
            ' handling are the same as for the branch 1 form.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' Row 2 needs the left neighbour found by the trd2 scan.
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

                ' Row 3 needs the tile below found by the trh2 scan.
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
                        mul = Int((2 * Rnd()) + 1)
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


                ' Missing rows are shown as "/" and their result boxes disabled, as for the first
                ' form.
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


                ' The m labels follow the same rule as in branch 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = CStr(nombrechiffre) & " x"
                    calculseul2.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = CStr(nombrechiffre) & " x"
                        calculseul2.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = CStr(nombrechiffre) & " x"
                        calculseul2.m6.Text = CStr(nombrechiffre) & " x"
                    End If

                End If

            End If
        End If


        ' Branch 3 runs only when neither side anchor matched. The tile snaps 53 pixels above a
        ' placed even-suffixed tile at the same Left, using that tile's h edge (colour 2 or 4).
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' Adding 53 measures the tile against the spot 53 pixels above the
                                ' anchor. Example: with the anchor at Top 300, Left 100, a release
                                ' at Top 252, Left 95 gives 252 − 300 + 53 = 5 and −5, both within
                                ' ±10, so the tile snaps to Top 247, Left 100.
                                If triangle37_1.Top - ctrl.Top + 53 <= 10 And _
                                triangle37_1.Top - ctrl.Top + 53 >= -10 And _
                                triangle37_1.Left - ctrl.Left <= 10 And _
                                triangle37_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"

                                        Call chiffrage()
                                        ' chiffre2h becomes row 1's number, paired with this
                                        ' tile's chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle37_1.Top = ctrl.Top - 53
                                        triangle37_1.Left = ctrl.Left
                                        triangle37_1.Enabled = False
                                        ' trg3 = 1 unlocks this branch's side-neighbour scans and
                                        ' its form.
                                        trg3 = 1
                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour of the raised tile: an exact match at Left − 30, d edge, colour 1 or
            ' 4. Its number is stored in chiffre3d and flagged by trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle37_1.Left - 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour at Left + 30 is checked with the g edge and colour 3 or 4. A
            ' match stores chiffre3g and also sets trd3, the same flag the left-neighbour check
            ' uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle37_1.Left + 30 = ctrl3.Left And triangle37_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            Call chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' The overlap refusal again, now against the raised position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And ctrl4.Name <> "triangle37_1" Then
                                    triangle37_1.Enabled = True
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    triangle37_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Form for branch 3: row 1 pairs chiffre2h with chiffre1b, and row 2 pairs chiffre3d
            ' with chiffre1g whenever trd3 is set.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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


                ' Empty rows are greyed out with "/" just as in the other two forms.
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

                ' m labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = CStr(nombrechiffre) & " x"
                    calculseul3.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = CStr(nombrechiffre) & " x"
                        calculseul3.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = CStr(nombrechiffre) & " x"
                        calculseul3.m6.Text = CStr(nombrechiffre) & " x"
                    End If

                End If

            End If

        End If
        ' Fin calcul seul

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Each successful snap in any branch adds one to compteurtriangle and shows it in
            ' compteur. Refused drops have already returned, and drops that found no anchor skip
            ' this step.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No branch found an anchor, so the tile returns to triangle37_2's position. It was never
        ' disabled on this path, so its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_1.Top = triangle37_2.Top
            triangle37_1.Left = triangle37_2.Left

        End If

    End Sub

End Class
