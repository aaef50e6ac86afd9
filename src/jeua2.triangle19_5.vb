' Handles the release of the triangle19_5 tile on Panel1. A right release swaps it for
' triangle19_6; any other release tries to snap it beside a tile already laid on the board. Laid
' tiles are recognised by Enabled = False. Their edge colours and numbers are fetched through the
' shared fields couleur1/couleur and chiffre with the helpers couleur_triangle and chiffrage.
' Three placement cases are tried in order: the tile to the right of a laid tile, to its left,
' then on top of it. Each later case runs only if the earlier ones found no reference tile. A
' successful drop locks the tile, opens a calculseul window with one number pair per touching edge
' for the current operation, and bumps the laid-tile counter; otherwise the tile goes back to
' triangle19_2's position.
Imports vb = Microsoft.VisualBasic

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release over the tile. The tr flags, chiffre fields, couleur1, chiffre,
    ''' gauche and compteurtriangle are not declared in this method. Their values therefore carry
    ''' over between releases, which is why the flags are zeroed before any scan.
    ''' </summary>
    Private Sub triangle19_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_5.MouseUpEvent
        ' In this VB6-style event, 2 is the right button, which swaps this tile for triangle19_6.
        ' The placement logic below does not run after a right release.
        If (e.button = 2) Then
            ' Hides this tile and shows triangle19_6 at the front of the z-order, so the
            ' replacement is not covered by other tiles sharing Panel1.
            triangle19_5.Visible = False
            triangle19_6.Visible = True
            triangle19_6.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A middle release leaves it as it was but still
        ' goes through all of the placement logic below.
        If (e.button = 1) Then
            _mouseDown = False

        End If

        ' Each tr flag marks one matched edge in one case: trg1/trg2/trg3 for the reference tile
        ' of cases 1, 2 and 3, trd for a side neighbour and trh for the tile below. They are
        ' zeroed on every release because later blocks branch on them. Stale 1s from an earlier
        ' drop would fill rows for edges that do not touch now.
        trg1 = 0

        trd1 = 0

        trh1 = 0


        trg2 = 0

        trd2 = 0

        trh2 = 0
        trg3 = 0

        trd3 = 0

        trh3 = 0


        ' These are the numbers this tile contributes to every pair in calculseul. chiffre1g is
        ' paired with a neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1b
        ' with the h value of the tile met vertically.
        chiffre1g = 2

        chiffre1d = 2

        chiffre1b = 9

        ' The first scan of case 1 builds the 183 names triangle1_2 to triangle61_6 with even
        ' suffixes 2, 4 and 6. For each name it walks all of Panel1.Controls, so every scan in
        ' this handler costs 183 passes over the panel's control list. Names with no matching
        ' control are passed over.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a tile already laid, because a successful
                        ' drop below sets Enabled = False on this tile too. The Top test keeps
                        ' only tiles whose Top is above socle1.Top minus one tile height
                        ' (triangle1_1.Height), so tiles lower than that are never used as
                        ' references.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(…, 9, 12) drops the eight letters of "triangle" and keeps the
                            ' suffix, so triangle12_4 gives coul12_4d; the length 12 only caps how
                            ' much is taken. couleur_triangle runs between setting couleur1 and
                            ' testing couleur, which is how the candidate's d-edge colour reaches
                            ' the check. It is called for every disabled candidate, before its
                            ' position is compared.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()

                            ' Matches when this tile lies within 10 px, both ways, of the spot 30
                            ' px right of the candidate at the same Top. Example: candidate at
                            ' Left 100, Top 200 and a release at Left 135, Top 195 give 135 - 130
                            ' = 5 and 195 - 200 = -5, both inside ±10, so it snaps. At Left 145
                            ' the gap is 15 and the candidate is skipped.
                            If (triangle19_5.Top - ctrl.Top <= 10 And triangle19_5.Top - ctrl.Top >= -10 And triangle19_5.Left - (ctrl.Left + 30) <= 10 And triangle19_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' The candidate's d edge must have colour 3 or 4 for the tiles to
                                ' join. Any other colour rejects the drop and ends the handler,
                                ' without trying cases 2 or 3.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage receives the same coul key through chiffre. Its
                                    ' result is read back from chiffred, which becomes the first
                                    ' operand of calculseul row 1.
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snaps exactly onto the spot and disables the tile. That
                                    ' marks it as laid for later scans. The exact-coordinate
                                    ' neighbour checks below also depend on this alignment.
                                    triangle19_5.Top = ctrl.Top
                                    triangle19_5.Left = ctrl.Left + 30
                                    triangle19_5.Enabled = False

                                    trg1 = 1
                                Else
                                    ' Colour mismatch: the tile is moved back to where
                                    ' triangle19_2 sits and the handler stops. No window opens and
                                    ' the counter is unchanged.
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If

                    End If

                Next

            Next b

        Next a


        ' With the tile snapped, this looks for a second laid tile touching its far side: Left
        ' exactly 30 px greater at the same Top. Exact equality works because the snap aligned
        ' coordinates. For example, this tile at Left 130 matches a neighbour at Left 160 and
        ' nothing else.
        If trg1 = 1 Then
            For c = 1 To 61
            For d = 2 To 6 Step 2
                triangle2 = "triangle" & c & "_" & d

                For Each ctrl2 In Panel1.Controls
                    If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then
                            couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                            couleur_triangle()
                            If (triangle19_5.Left + 30) = (ctrl2.Left) And triangle19_5.Top = ctrl2.Top Then
                                ' That neighbour's g edge must be colour 1 or 4. Its number goes
                                ' to chiffre3g, the first operand of row 2.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    ' The snap had disabled the tile, so it is re-enabled as well
                                    ' as moved back. Left disabled at triangle19_2's spot, it
                                    ' would count as a laid tile in later scans.
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    triangle19_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next d
            Next c

        End If

        ' Third check of case 1 looks for a laid tile exactly 53 px lower at the same Left. Its h
        ' edge must be colour 2 or 4 and supplies chiffre4h for row 3. Example: this tile at Top
        ' 200, Left 130 matches a tile at Top 253, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()
                                If (triangle19_5.Top + 53) = ctrl3.Top And triangle19_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        triangle19_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next g
            Next f
        End If
        ' Occupancy check over names with odd suffixes 1, 3 and 5: if a laid tile already sits at
        ' exactly this tile's Top and Left, the drop is undone. This runs even when nothing
        ' snapped. Dropping straight onto a laid odd-suffix tile therefore also sends this tile
        ' back.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes the tile itself. Its suffix 5 is among the
                            ' odd ones scanned, and after a snap it is disabled and at its own
                            ' position, so it would always match.
                            If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                triangle19_5.Enabled = True

                                triangle19_5.Top = triangle19_2.Top
                                triangle19_5.Left = triangle19_2.Left

                                triangle19_5.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If
                Next

            Next i
        Next h

        ' Opens one calculseul window per successful case-1 drop. Show is non-modal, so the
        ' handler continues and fills the labels afterwards. Row 1 pairs chiffre2d with chiffre1g,
        ' row 2 chiffre3g with chiffre1d, and row 3 chiffre4h with chiffre1b.
        If trg1 = 1 Then
            Dim calcul = New calculseul()
            calcul.Show()
            ' operation chooses the sign. For 1, the neighbour's number comes first with "+". If
            ' operation is none of 1 to 4, row 1 gets no operands or sign.
            If operation = 1 Then


                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            Else
                If operation = 2 Then
                    ' Subtraction puts the larger value first so the difference is never negative.
                    ' With chiffre1g = 2, a chiffre2d of 5 shows 5 - 2 and a chiffre2d of 1 shows
                    ' 2 - 1. On a tie the Else branch runs, showing the two equal numbers.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = "-"

                Else
                    If operation = 3 Then
                        Randomize()
                        ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so Int(2
                        ' * Rnd() + 1) is 1 or 2 and decides which factor is written first.
                        ' Example: Rnd() = 0.7 gives Int(2.4) = 2, putting this tile's chiffre1g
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
                    Else
                        If operation = 4 Then
                            ' Division orders the pair like subtraction, larger first, so the
                            ' dividend is never the smaller number.
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row 2 is filled only when case 1 found the far-side neighbour. It follows the same
            ' four operation rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then


                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = "-"

                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If

            ' Row 3 is filled only when a tile lies directly below, pairing chiffre4h with
            ' chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then


                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b

                    calcul.signe3.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"

                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "x"

                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If

            ' Rows without a touching tile show "/" in both operands and in the result box, and
            ' that box is disabled. Only edges that really touch ask for an answer.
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
            ' With neither extra row present, total is also set to "/" and disabled, leaving a
            ' single calculation in the window.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre & " x" on both operand
            ' labels; for example, nombrechiffre = 3 shows "3 x". Rows showing "/" keep their m
            ' labels as they were.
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

        ' Case 2 is tried only when case 1 found no reference tile. This tile is dropped to the
        ' left of a laid tile, so the side edges swap roles. The reference tile's g edge meets
        ' this tile's chiffre1d, and any second neighbour lies 30 px further left.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()

                                ' Mirror of the case-1 window: match within ±10 px of the spot 30
                                ' px left of the candidate. Candidate at Left 100, Top 200 and a
                                ' release at Left 75, Top 204 give 75 - 70 = 5 and 4. The tile
                                ' snaps to Left 70, Top 200.
                                If (triangle19_5.Top - ctrl.Top <= 10 And triangle19_5.Top - ctrl.Top >= -10 And triangle19_5.Left - (ctrl.Left - 30) <= 10 And triangle19_5.Left - (ctrl.Left - 30) >= -10) Then

                                    ' The reference tile's g edge must be colour 1 or 4. A
                                    ' mismatch stops the handler before case 3 is tried.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle19_5.Top = ctrl.Top
                                        triangle19_5.Left = ctrl.Left - 30
                                        triangle19_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is written only on a case-2 snap; nothing in this
                                        ' handler sets it back to 0.
                                        gauche = 1

                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If

                        End If

                    Next

                Next b

            Next a

            ' Second side neighbour for case 2: exactly 30 px left of the snapped tile at the same
            ' Top. Its d edge must be colour 3 or 4, and its number goes to chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (triangle19_5.Left - 30) = (ctrl2.Left) And triangle19_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' The tile directly below is found and checked as in case 1: 53 px lower, h colour 2
            ' or 4. Its number goes into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()
                                    If (triangle19_5.Top + 53) = ctrl3.Top And triangle19_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Same occupancy check as in case 1, repeated for the spot case 2 may have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                    triangle19_5.Enabled = True

                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left

                                    triangle19_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next i
            Next h
            ' Case-2 window: row 1 pairs chiffre2g with chiffre1d, row 2 chiffre3d with chiffre1g,
            ' and row 3 chiffre4h with chiffre1b. Sign and ordering rules are the same as in case
            ' 1.
            If trg2 = 1 Then
                Dim calcul = New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d
                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 is written only when the left-hand second neighbour matched (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then


                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        calcul.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                ' Same "/" blanking and disabling of untouched rows as in case 1, keyed on trd2
                ' and trh2.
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
                ' Multiplier labels are set as in case 1, only for rows that have a matching tile.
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

        ' Case 3 is tried only when neither side case found a reference. This tile is dropped on
        ' top of a laid tile, whose h edge meets this tile's chiffre1b.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()

                                ' Matches when this tile's Top is within ±10 px of 53 px above the
                                ' candidate and its Left within ±10 of the candidate's. Candidate
                                ' at Top 253, Left 100 and a release at Top 195, Left 103 give 195
                                ' - 253 + 53 = -5 and 3. The tile snaps to Top 200, Left 100.
                                If (triangle19_5.Top - ctrl.Top + 53 <= 10 And triangle19_5.Top - ctrl.Top + 53 >= -10 And triangle19_5.Left - ctrl.Left <= 10 And triangle19_5.Left - ctrl.Left >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' Snaps 53 px above the candidate and locks the tile. This
                                        ' matches the 53 px vertical step used by the
                                        ' below-neighbour checks of cases 1 and 2.
                                        triangle19_5.Top = ctrl.Top - 53
                                        triangle19_5.Left = ctrl.Left
                                        triangle19_5.Enabled = False

                                        trg3 = 1


                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If

                        End If

                    Next

                Next b

            Next a

            ' Side neighbour exactly 30 px to the left at the same Top. Its d edge must be colour
            ' 3 or 4, and its number goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (triangle19_5.Left - 30) = (ctrl2.Left) And triangle19_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' Side neighbour exactly 30 px to the right at the same Top, with g colour 1 or 4. It
            ' sets the same trd3 flag as the left-hand check, so either side turns on row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If (triangle19_5.Left + 30) = ctrl3.Left And triangle19_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Occupancy check once more, now for the spot case 3 snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                    triangle19_5.Enabled = True

                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left

                                    triangle19_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next i
            Next h
            ' Case-3 window: row 1 pairs chiffre2h, from the tile below, with chiffre1b. Row 2
            ' pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul = New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2h
                                calcul.chiffre2.Text = chiffre1b
                            Else
                                calcul.chiffre1.Text = chiffre1b
                                calcul.chiffre2.Text = chiffre2h
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul.chiffre1.Text = chiffre2h
                                    calcul.chiffre2.Text = chiffre1b
                                Else
                                    calcul.chiffre1.Text = chiffre1b
                                    calcul.chiffre2.Text = chiffre2h
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then


                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        calcul.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                ' Rows with no matching tile are blanked with "/" and their result boxes disabled,
                ' as in the other cases.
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

        ' Any case that snapped counts as one more laid tile: compteurtriangle is incremented and
        ' shown in compteur. Drops rejected by an Exit Sub above never reach this point, so they
        ' are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No case found a reference tile, so the tile returns to triangle19_2's position. No snap
        ' disabled it during this release, so Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_5.Top = triangle19_2.Top
            triangle19_5.Left = triangle19_2.Left

        End If
    End Sub
End Class
