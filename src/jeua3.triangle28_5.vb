' Handles the release of the draggable triangle28_5 tile on Panel1 and decides whether it can be
' placed next to a tile already fixed there. It tries up to three anchor positions in a fixed
' priority order: to the right of a fixed even-numbered tile (trg1), then to its left (trg2), then
' above it (trg3). For each position, a neighbour's colour code is read by setting couleur1 and
' calling couleur_triangle(), which leaves the code in couleur. Its number is read by setting
' chiffre and calling chiffrage(), which leaves it in chiffreg/chiffred/chiffreh. If a code does
' not match, or the tile would overlap another one, the tile goes back to triangle28_2's position.
' If it is accepted, a calculseul form opens with one to three arithmetic rows pairing the
' neighbours' numbers with this tile's fixed numbers, and compteurtriangle is incremented.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub below leaves before the counter update at the end, so only a drop that
    ''' reaches the last block with trg1, trg2 or trg3 set is counted. Left-button releases and any
    ''' other button value except 2 run the full placement logic.
    ''' </summary>
    Private Sub triangle28_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_5.MouseUpEvent

        ' Right button (2) hides this tile and brings triangle28_6 to the front in its place. The
        ' placement checks below do not run on triangle28_5.
        If e.button = 2 Then
            triangle28_5.Visible = False : triangle28_6.Visible = True : triangle28_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; the placement checks still run for any button
        ' other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These form-level flags are zeroed on every release, so results from an earlier drop
        ' cannot make this one look attached: trgN marks the anchor found in attempt N, trdN the
        ' extra side neighbour, trhN the neighbour below.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed numbers of triangle28_5 itself, set again on each call; the calculseul rows pair
        ' them with the numbers read from neighbouring tiles.
        chiffre1g = 1 : chiffre1d = 8 : chiffre1b = 7


        ' First attempt: scan the 183 names triangle1_2 .. triangle61_6 (even suffixes only) and
        ' look each one up by comparing names against every control in Panel1.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2
                ' For a = 28 and b = 4 this builds "triangle28_4"; names with no matching control
                ' are simply never found by the inner loop.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile is treated as placed, since this handler disables
                        ' triangle28_5 once it snaps. Only placed tiles whose Top lies above
                        ' socle1.Top minus triangle1_1.Height can serve as the first anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix:
                            ' "triangle28_4" becomes "28_4", so couleur1 is "coul28_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be assigned
                            ' first or the test below uses a stale code.
                            couleur_triangle()


                            ' Snap zone of ±10 pixels around the spot 30 pixels right of the
                            ' anchor: anchor at Top 200, Left 300 and a drop at Top 203, Left 335
                            ' gives differences 3 and 5, so the tile snaps to Top 200, Left 330.
                            If triangle28_5.Top - ctrl.Top <= 10 And triangle28_5.Top - ctrl.Top >= -10 And triangle28_5.Left - (ctrl.Left + 30) <= 10 And triangle28_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side the anchor must have colour code 3 or 4; any other
                                ' code inside the snap zone rejects the drop immediately.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the chiffre string set just above, and its
                                    ' result is copied out of chiffred before the next call
                                    ' overwrites it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes exact coordinates, and the later neighbour
                                    ' and overlap tests compare with = rather than a tolerance, so
                                    ' they rely on this alignment.
                                    triangle28_5.Top = ctrl.Top
                                    triangle28_5.Left = ctrl.Left + 30
                                    ' Disabling marks triangle28_5 as placed; the rejection paths
                                    ' below set Enabled back to True.
                                    triangle28_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour in the snap zone sends the tile to
                                    ' triangle28_2's position and ends the handler without opening
                                    ' calculseul or counting.
                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After a right-side snap, look for a placed tile exactly 30 pixels further right on the
        ' same row and check its "g" code.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, this neighbour search has no height limit
                            ' relative to socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because triangle28_5 was snapped to
                                ' whole offsets from the anchor; an unsnapped tile would never
                                ' match here.
                                If triangle28_5.Left + 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                    ' Codes 1 or 4 are accepted on this side. A mismatching
                                    ' neighbour rejects the whole placement, not just this row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        ' Undoes the Enabled = False set during the snap, so the
                                        ' rejected tile is not treated as placed by later scans.
                                        triangle28_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Neighbour directly below: same Left and a Top exactly 53 pixels larger, checked against
        ' its "h" code.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle28_5.Top + 53 = ctrl3.Top And triangle28_5.Left = ctrl3.Left Then
                                    ' Codes 2 or 4 are accepted for the tile below; otherwise the
                                    ' placement is rejected as above.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        triangle28_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If



        ' Overlap check against placed tiles with odd suffixes (_1, _3, _5). An exact position
        ' match with any of them cancels the drop, even after a successful snap.
        For h = 1 To 61 Step 1

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls ' Tout les autres trianlges autour

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The odd scan also visits triangle28_5 itself, which is disabled once
                            ' snapped and always matches its own position; the name test keeps it
                            ' from rejecting itself.
                            If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then
                                triangle28_5.Enabled = True
                                triangle28_5.Top = triangle28_2.Top
                                triangle28_5.Left = triangle28_2.Left
                                triangle28_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only when attempt one snapped and no neighbour or overlap check rejected it; a
        ' new calculseul window is created and shown for each accepted drop.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            calcul.Show()

            ' Row 1 pairs the anchor's number chiffre2d with this tile's chiffre1g; operation
            ' picks the sign shown in signe1.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so 8 and 1 display as 8 - 1 rather
                ' than 1 - 8; equal values take the Else branch, which gives the same text.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer so Rnd differs between drops.
                Randomize()
                ' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int yields 1 or 2; for
                ' example, 0.7 gives 2.4 and then 2, which puts chiffre1g first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so 8 and 1 show as 8 : 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"
            End If
            ' Row 2 exists only if the right-hand neighbour matched; it pairs that neighbour's
            ' chiffre3g with this tile's chiffre1d, with the same sign and ordering rules as row
            ' 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ' Row 3 pairs the lower neighbour's chiffre4h with this tile's chiffre1b when trh1 is
            ' set.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = ":"
                End If
            End If


            ' Rows without a matched neighbour are filled with "/" and their result box is
            ' disabled, so only rows that exist can be answered.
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
            ' With neither extra row present there is nothing to add up, so the total box is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label present gets a nombrechiffre
            ' multiplier prefix; m3/m4 and m5/m6 are set only for rows that were filled.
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
        ' Second attempt, run only if the first found no anchor: the same even-numbered scan, now
        ' looking for a spot 30 pixels to the left of a placed tile and using its "g" code.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Anchor at Top 200, Left 300 and a drop at Top 195, Left 262:
                                ' differences of -5 and -8 are inside ±10, so the tile snaps to
                                ' Top 200, Left 270.
                                If triangle28_5.Top - ctrl.Top <= 10 And triangle28_5.Top - ctrl.Top >= -10 And triangle28_5.Left - (ctrl.Left - 30) <= 10 And triangle28_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The left-side anchor must show code 1 or 4, the mirror of
                                    ' codes 3 or 4 in the first attempt.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_5.Top = ctrl.Top
                                        triangle28_5.Left = ctrl.Left - 30
                                        triangle28_5.Enabled = False
                                        trg2 = 1
                                        ' Within this handler, only this branch sets gauche, and
                                        ' only when a left-side snap succeeds.
                                        gauche = 1

                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour sits 30 pixels further left on the same row and is checked with
            ' its "d" code, which must be 3 or 4.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_5.Left - 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The tile below is checked the same way as in the first attempt: same Left, Top plus
            ' 53, and code 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle28_5.Top + 53 = ctrl3.Top And triangle28_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same odd-suffix overlap check as before, needed again because the second attempt
            ' moved the tile to a new spot.
            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls ' Tout les autres trianlges autour

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then
                                    triangle28_5.Enabled = True
                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    triangle28_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for a left-side placement: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, each with the
            ' same sign and ordering rules.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger value first for subtraction, as in the first attempt.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 draw as before to pick operand order for multiplication.
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 needs the farther-left neighbour found by the trd2 search.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 needs the neighbour below found by the trh2 search.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If


                ' Missing rows and the total are blanked exactly as in the first attempt, using
                ' this attempt's flags.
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


                ' Multiplier labels follow the same rule, keyed on trd2 and trh2.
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


        ' Third attempt, run only when neither side snap worked: look for a placed tile that
        ' triangle28_5 can sit directly above, using that tile's "h" code.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The sum Top - ctrl.Top + 53 is near zero when triangle28_5 is
                                ' about 53 pixels above the anchor: anchor Top 300 and drop Top
                                ' 250 give 3, and with Left within ±10 the tile snaps to Top 247,
                                ' Left 300.
                                If triangle28_5.Top - ctrl.Top + 53 <= 10 And triangle28_5.Top - ctrl.Top + 53 >= -10 And triangle28_5.Left - ctrl.Left <= 10 And triangle28_5.Left - ctrl.Left >= -10 Then
                                    ' Codes 2 or 4 are required on the anchor below; otherwise the
                                    ' tile returns to triangle28_2's position.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps to exactly 53 pixels above the anchor, matching
                                        ' the offset the other attempts use for the tile below.
                                        triangle28_5.Top = ctrl.Top - 53
                                        triangle28_5.Left = ctrl.Left
                                        triangle28_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbour 30 pixels to the left on the new row, checked with its "d" code (3 or
            ' 4); a match sets trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_5.Left - 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Side neighbour 30 pixels to the right on the new row, checked with its "g" code,
            ' which must be 1 or 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle28_5.Left + 30 = ctrl3.Left And triangle28_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check again for the above-anchor position.
            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls ' Tout les autres trianlges autour

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then
                                    triangle28_5.Enabled = True
                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    triangle28_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the above placement: row 1 pairs the anchor's chiffre2h with this tile's
            ' chiffre1b, and row 2 pairs chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger value first for subtraction.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Random operand order for multiplication, as before.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If

                    calcul.signe1.Text = ":"
                End If
                ' Row 2 follows the same operation rules, keyed on trd3.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 is built only when trh3 is 1, pairing chiffre4h with chiffre1b.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If


                ' Unmatched rows and the total are blanked using this attempt's trd3 and trh3
                ' flags.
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

                ' Multiplier prefixes follow the same per-row rule with trd3 and trh3.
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


        ' Any successful anchor that survived all the rejection checks counts one placed tile, and
        ' the running count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

        ' No anchor in snap range under any of the three attempts: the tile goes back to
        ' triangle28_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_5.Top = triangle28_2.Top
            triangle28_5.Left = triangle28_2.Left
        End If



    End Sub
End Class
