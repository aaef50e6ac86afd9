' Handles dropping the draggable tile triangle48_5 on Panel1. It tries three placements in turn:
' 30 px to the right of a placed tile, 30 px to its left, or 53 px above it, and each later
' attempt runs only when the earlier ones snapped nothing. Placed tiles are recognised by Enabled
' = False and by names of the form triangle<n>_<even>; for each candidate the code sets couleur1
' or chiffre, calls couleur_triangle or chiffrage, and reads couleur, chiffred, chiffreg or
' chiffreh back. A colour the current attempt does not accept sends the tile back to
' triangle48_2's position and ends the handler. After a snap, exact-position checks find further
' neighbours and flag them in trd1..3 and trh1..3; a calculseul form then opens with one exercise
' row per touching edge, the sign chosen by operation, and the compteur label counts accepted
' placements.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. The result is one of three: a snapped, disabled
    ''' tile with a new calculseul form and a counter step; the tile moved back to triangle48_2's
    ''' position; or, for the right button, a swap to triangle48_6.
    ''' </summary>
    Private Sub triangle48_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_5.MouseUpEvent
        ' The right button hides this tile and brings triangle48_6 to the front in its place. The
        ' placement checks below do not run for triangle48_5 on this same release.
        If e.button = 2 Then
            triangle48_5.Visible = False
            triangle48_6.Visible = True
            triangle48_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown, but the placement logic below runs for any button
        ' but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they are cleared first; a flag
        ' left at 1 by an earlier drop would otherwise add rows to this drop's exercise form or
        ' bump the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Values of this tile's own edges, by how they are paired below. chiffre1g goes with a
        ' tile touching on the left, chiffre1d with one on the right and chiffre1b with one 53 px
        ' below. For example, a left neighbour worth 3 under operation 1 yields the row 3 + 7.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 2

        ' Attempt one scans the 183 names triangle1_2 to triangle61_6 with even suffixes only, so
        ' triangle48_5 itself is never a candidate here; each name is compared with every control
        ' on Panel1, and the scan does not stop after a match.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only tiles already placed (disabled) and lying above the line socle1.Top
                        ' minus triangle1_1.Height can serve as the anchor; the exact-position
                        ' neighbour checks further down drop this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d"; the length 12 only caps
                            ' the suffix.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so each lookup must be set up and read back before the
                            ' next one starts.
                            couleur_triangle()
                            ' Snap window of ±10 px around the spot 30 px right of the anchor at
                            ' the same height. With the anchor at Left 100, Top 200, a drop at
                            ' Left 137, Top 195 gives 137 - 130 = 7 and 195 - 200 = -5, both
                            ' inside, so the tile snaps to (130, 200).
                            If triangle48_5.Top - ctrl.Top <= 10 And triangle48_5.Top - ctrl.Top >= -10 And (triangle48_5.Left - (ctrl.Left + 30) <= 10 And triangle48_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' For this join the anchor's d edge must have colour 3 or 4; any
                                ' other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage takes the same coul name, this time in chiffre,
                                    ' and its result for a d edge is read from chiffred.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is put exactly on the grid so the exact-equality
                                    ' neighbour checks below can match. It is disabled so the
                                    ' overlap scan and later drops treat it as placed.
                                    triangle48_5.Top = ctrl.Top
                                    triangle48_5.Left = ctrl.Left + 30
                                    triangle48_5.Enabled = False
                                    ' trg1 = 1 gates the neighbour checks, the exercise form and
                                    ' the counter, and keeps attempts two and three from running.
                                    trg1 = 1


                                Else

                                    ' Wrong colour: the tile returns to triangle48_2's position
                                    ' and the handler ends, so no form opens and the counter does
                                    ' not move.
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    Exit Sub
                                End If


                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' Only after a snap: a tile now touching on the right is found by exact position, because
        ' the snapped tile sits on the grid.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right neighbour is judged by its g edge, and its value comes
                                ' back in chiffreg.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 px to the right at the same
                                ' height; a tile snapped at Left 130, Top 200 needs a placed tile
                                ' at (160, 200).
                                If triangle48_5.Left + 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the whole snap, including the Enabled
                                        ' = False set when it snapped, so the tile can be dragged
                                        ' again.
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        triangle48_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next


        End If

        ' Also only after a snap: the tile directly below, judged by its h edge.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' The match is exact: a tile snapped at Top 200 needs a placed
                                ' tile at Top 253 with the same Left.
                                If triangle48_5.Top + 53 = ctrl3.Top And triangle48_5.Left = ctrl3.Left Then
                                    ' Any colour from 1 to 4 is accepted on this edge; only other
                                    ' values reject the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        triangle48_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next


        End If

        ' Overlap check against odd-suffixed tiles, run whether or not attempt one snapped; a
        ' placed one at exactly this tile's position undoes the drop. triangle48_5 is itself in
        ' this scan and is disabled after a snap, which is why its own name is excluded.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then
                                triangle48_5.Enabled = True
                                triangle48_5.Top = triangle48_2.Top
                                triangle48_5.Left = triangle48_2.Left
                                triangle48_5.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next


        If trg1 = 1 Then
            ' calculseul is shown without waiting (Show, not ShowDialog), so the handler goes on
            ' filling its fields after it appears; each accepted drop opens a new instance.
            Dim calcul As calculseul = New calculseul
            calcul.Show()
            ' Row one pairs the anchor's value with chiffre1g and operation picks the sign; values
            ' of operation other than 1 to 4 leave the row unset by this code.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d.ToString
                calcul.chiffre2.Text = chiffre1g.ToString
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger number goes first: chiffre2d = 3 and chiffre1g =
                    ' 7 give 7 - 3. Equal values take the Else branch, which shows the same digits
                    ' either way.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d.ToString
                        calcul.chiffre2.Text = chiffre1g.ToString

                    Else
                        calcul.chiffre1.Text = chiffre1g.ToString
                        calcul.chiffre2.Text = chiffre2d.ToString

                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields
                        ' only 1 or 2 because Rnd is below 1. Rnd = 0.6 gives Int(2.2) = 2, which
                        ' puts this tile's value first.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2d.ToString
                            calcul.chiffre2.Text = chiffre1g.ToString


                        Else
                            calcul.chiffre1.Text = chiffre1g.ToString
                            calcul.chiffre2.Text = chiffre2d.ToString


                        End If
                        calcul.signe1.Text = "x"
                    Else

                        If operation = 4 Then
                            ' Division orders the operands like subtraction, larger first, so the
                            ' quotient is at least 1 when both values are positive.
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d.ToString
                                calcul.chiffre2.Text = chiffre1g.ToString

                            Else
                                calcul.chiffre1.Text = chiffre1g.ToString
                                calcul.chiffre2.Text = chiffre2d.ToString

                            End If
                            calcul.signe1.Text = ":"


                        End If

                    End If
                End If

            End If

            ' Row two is filled only when a right neighbour was found, and pairs its chiffre3g
            ' with this tile's chiffre1d under the same four sign rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g.ToString
                    calcul.chiffre4.Text = chiffre1d.ToString
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g.ToString
                            calcul.chiffre4.Text = chiffre1d.ToString

                        Else
                            calcul.chiffre3.Text = chiffre1d.ToString
                            calcul.chiffre4.Text = chiffre3g.ToString

                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3g.ToString
                                calcul.chiffre4.Text = chiffre1d.ToString


                            Else
                                calcul.chiffre3.Text = chiffre1d.ToString
                                calcul.chiffre4.Text = chiffre3g.ToString


                            End If
                            calcul.signe2.Text = "x"
                        Else

                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calcul.chiffre3.Text = chiffre3g.ToString
                                    calcul.chiffre4.Text = chiffre1d.ToString

                                Else
                                    calcul.chiffre3.Text = chiffre1d.ToString
                                    calcul.chiffre4.Text = chiffre3g.ToString

                                End If
                                calcul.signe2.Text = ":"


                            End If

                        End If
                    End If

                End If

            End If


            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, again with the same
            ' sign and ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h.ToString
                    calcul.chiffre6.Text = chiffre1b.ToString
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h.ToString
                            calcul.chiffre6.Text = chiffre1b.ToString

                        Else
                            calcul.chiffre5.Text = chiffre1b.ToString
                            calcul.chiffre6.Text = chiffre4h.ToString

                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4h.ToString
                                calcul.chiffre6.Text = chiffre1b.ToString

                            Else
                                calcul.chiffre5.Text = chiffre1b.ToString
                                calcul.chiffre6.Text = chiffre4h.ToString

                            End If
                            calcul.signe3.Text = "x"
                        Else

                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calcul.chiffre5.Text = chiffre4h.ToString
                                    calcul.chiffre6.Text = chiffre1b.ToString

                                Else
                                    calcul.chiffre5.Text = chiffre1b.ToString
                                    calcul.chiffre6.Text = chiffre4h.ToString

                                End If
                                calcul.signe3.Text = ":"


                            End If

                        End If
                    End If

                End If

            End If


            ' A row with no neighbour is shown as "/" and its answer box is disabled so nothing
            ' can be typed in it.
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

            ' The total is blanked only when both extra rows are absent, leaving the single row
            ' built from the anchor.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a row in use gets nombrechiffre
            ' followed by " x"; m1 and m2 belong to row one, which is always filled on this path.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre.ToString + " x"
                calcul.m2.Text = nombrechiffre.ToString + " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre.ToString + " x"
                    calcul.m4.Text = nombrechiffre.ToString + " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre.ToString + " x"
                    calcul.m6.Text = nombrechiffre.ToString + " x"
                End If

            End If

        End If

        ' Attempt two, only when attempt one snapped nothing: the tile is dropped near the left of
        ' a placed tile, so its own right edge meets the anchor.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Window around the spot 30 px left of the anchor. With the anchor
                                ' at Left 100, Top 200, a drop at Left 63, Top 206 gives 63 - 70 =
                                ' -7 and 6, so the tile snaps to (70, 200).
                                If triangle48_5.Top - ctrl.Top <= 10 And triangle48_5.Top - ctrl.Top >= -10 And (triangle48_5.Left - (ctrl.Left - 30) <= 10 And triangle48_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' This join reads the anchor's g edge and accepts colour 1 or
                                    ' 4, the same set as the right-neighbour check of attempt one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_5.Top = ctrl.Top
                                        triangle48_5.Left = ctrl.Left - 30
                                        triangle48_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1


                                    Else

                                        ' Rejected colour: the same return to triangle48_2's
                                        ' position and early exit as in attempt one.
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap, a placed tile exactly 30 px to the left at the same height is
            ' checked by its d edge, needing colour 3 or 4, and supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle48_5.Left - 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The tile 53 px below is checked as in attempt one, with the same colour rule and the
            ' same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle48_5.Top + 53 = ctrl3.Top And triangle48_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Same overlap test as before, repeated because attempt two may have moved and
            ' disabled the tile.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then
                                    triangle48_5.Enabled = True
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    triangle48_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Row one now pairs the anchor's chiffre2g with chiffre1d, since the anchor touches
            ' this tile's right side.
            If trg2 = 1 Then
                Dim calcul2 As calculseul = New calculseul
                calcul2.Show()
                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g.ToString
                    calcul2.chiffre2.Text = chiffre1d.ToString
                    calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g.ToString
                            calcul2.chiffre2.Text = chiffre1d.ToString

                        Else
                            calcul2.chiffre1.Text = chiffre1d.ToString
                            calcul2.chiffre2.Text = chiffre2g.ToString

                        End If
                        calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul2.chiffre1.Text = chiffre2g.ToString
                                calcul2.chiffre2.Text = chiffre1d.ToString


                            Else
                                calcul2.chiffre1.Text = chiffre1d.ToString
                                calcul2.chiffre2.Text = chiffre2g.ToString


                            End If
                            calcul2.signe1.Text = "x"
                        Else

                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g.ToString
                                    calcul2.chiffre2.Text = chiffre1d.ToString

                                Else
                                    calcul2.chiffre1.Text = chiffre1d.ToString
                                    calcul2.chiffre2.Text = chiffre2g.ToString

                                End If
                                calcul2.signe1.Text = ":"


                            End If

                        End If
                    End If

                End If

                ' Row two pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d.ToString
                        calcul2.chiffre4.Text = chiffre1g.ToString
                        calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d.ToString
                                calcul2.chiffre4.Text = chiffre1g.ToString

                            Else
                                calcul2.chiffre3.Text = chiffre1g.ToString
                                calcul2.chiffre4.Text = chiffre3d.ToString

                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre3.Text = chiffre3d.ToString
                                    calcul2.chiffre4.Text = chiffre1g.ToString


                                Else
                                    calcul2.chiffre3.Text = chiffre1g.ToString
                                    calcul2.chiffre4.Text = chiffre3d.ToString


                                End If
                                calcul2.signe2.Text = "x"
                            Else

                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul2.chiffre3.Text = chiffre3d.ToString
                                        calcul2.chiffre4.Text = chiffre1g.ToString

                                    Else
                                        calcul2.chiffre3.Text = chiffre1g.ToString
                                        calcul2.chiffre4.Text = chiffre3d.ToString

                                    End If
                                    calcul2.signe2.Text = ":"


                                End If

                            End If
                        End If

                    End If

                End If


                ' Row three is built as in attempt one, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h.ToString
                        calcul2.chiffre6.Text = chiffre1b.ToString
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul2.chiffre5.Text = chiffre4h.ToString
                                calcul2.chiffre6.Text = chiffre1b.ToString

                            Else
                                calcul2.chiffre5.Text = chiffre1b.ToString
                                calcul2.chiffre6.Text = chiffre4h.ToString

                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4h.ToString
                                    calcul2.chiffre6.Text = chiffre1b.ToString

                                Else
                                    calcul2.chiffre5.Text = chiffre1b.ToString
                                    calcul2.chiffre6.Text = chiffre4h.ToString

                                End If
                                calcul2.signe3.Text = "x"
                            Else

                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul2.chiffre5.Text = chiffre4h.ToString
                                        calcul2.chiffre6.Text = chiffre1b.ToString

                                    Else
                                        calcul2.chiffre5.Text = chiffre1b.ToString
                                        calcul2.chiffre6.Text = chiffre4h.ToString

                                    End If
                                    calcul2.signe3.Text = ":"


                                End If

                            End If
                        End If

                    End If

                End If


                ' Rows without a neighbour and, when both are missing, the total are blanked with
                ' "/" as on the first form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre.ToString + " x"
                    calcul2.m2.Text = nombrechiffre.ToString + " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre.ToString + " x"
                        calcul2.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre.ToString + " x"
                        calcul2.m6.Text = nombrechiffre.ToString + " x"
                    End If

                End If

            End If


        End If


        ' Attempt three, only when neither side join snapped: the tile is dropped above a placed
        ' tile, so its bottom meets the anchor's h edge.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Adding 53 centres the window on the spot 53 px above the anchor.
                                ' With the anchor at Top 200, a drop at Top 150 with the same Left
                                ' gives 150 - 200 + 53 = 3, inside ±10, so the tile snaps to Top
                                ' 147.
                                If triangle48_5.Top - ctrl.Top + 53 <= 10 And triangle48_5.Top - ctrl.Top + 53 >= -10 And (triangle48_5.Left - ctrl.Left <= 10 And triangle48_5.Left - ctrl.Left >= -10) Then


                                    ' The anchor's h edge accepts any colour from 1 to 4, as in
                                    ' the below-neighbour checks.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle48_5.Top = ctrl.Top - 53
                                        triangle48_5.Left = ctrl.Left
                                        triangle48_5.Enabled = False
                                        trg3 = 1

                                    Else

                                        ' Rejected colour ends the drop here with the tile back at
                                        ' triangle48_2's position.
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' After snapping above, a tile exactly 30 px to the left is checked by its d edge
            ' (colour 3 or 4) and fills chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle48_5.Left - 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' A tile exactly 30 px to the right is checked by its g edge (colour 1 or 4). It sets
            ' the same trd3 flag as the left-hand check, and its value goes to chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle48_5.Left + 30 = ctrl3.Left And triangle48_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Overlap test once more, for the position attempt three may have set.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then
                                    triangle48_5.Enabled = True
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    triangle48_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the lower anchor's chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As calculseul = New calculseul
                calcul3.Show()
                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2h.ToString
                    calcul3.chiffre2.Text = chiffre1b.ToString
                    calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul3.chiffre1.Text = chiffre2h.ToString
                            calcul3.chiffre2.Text = chiffre1b.ToString

                        Else
                            calcul3.chiffre1.Text = chiffre1b.ToString
                            calcul3.chiffre2.Text = chiffre2h.ToString

                        End If
                        calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul3.chiffre1.Text = chiffre2h.ToString
                                calcul3.chiffre2.Text = chiffre1b.ToString


                            Else
                                calcul3.chiffre1.Text = chiffre1b.ToString
                                calcul3.chiffre2.Text = chiffre2h.ToString


                            End If
                            calcul3.signe1.Text = "x"
                        Else

                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul3.chiffre1.Text = chiffre2h.ToString
                                    calcul3.chiffre2.Text = chiffre1b.ToString

                                Else
                                    calcul3.chiffre1.Text = chiffre1b.ToString
                                    calcul3.chiffre2.Text = chiffre2h.ToString

                                End If
                                calcul3.signe1.Text = ":"


                            End If

                        End If
                    End If

                End If

                ' Row two reads chiffre3d with chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d.ToString
                        calcul3.chiffre4.Text = chiffre1g.ToString
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d.ToString
                                calcul3.chiffre4.Text = chiffre1g.ToString

                            Else
                                calcul3.chiffre3.Text = chiffre1g.ToString
                                calcul3.chiffre4.Text = chiffre3d.ToString

                            End If
                            calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre3.Text = chiffre3d.ToString
                                    calcul3.chiffre4.Text = chiffre1g.ToString


                                Else
                                    calcul3.chiffre3.Text = chiffre1g.ToString
                                    calcul3.chiffre4.Text = chiffre3d.ToString


                                End If
                                calcul3.signe2.Text = "x"
                            Else

                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul3.chiffre3.Text = chiffre3d.ToString
                                        calcul3.chiffre4.Text = chiffre1g.ToString

                                    Else
                                        calcul3.chiffre3.Text = chiffre1g.ToString
                                        calcul3.chiffre4.Text = chiffre3d.ToString

                                    End If
                                    calcul3.signe2.Text = ":"


                                End If

                            End If
                        End If

                    End If

                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h.ToString
                        calcul3.chiffre6.Text = chiffre1b.ToString
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul3.chiffre5.Text = chiffre4h.ToString
                                calcul3.chiffre6.Text = chiffre1b.ToString

                            Else
                                calcul3.chiffre5.Text = chiffre1b.ToString
                                calcul3.chiffre6.Text = chiffre4h.ToString

                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4h.ToString
                                    calcul3.chiffre6.Text = chiffre1b.ToString

                                Else
                                    calcul3.chiffre5.Text = chiffre1b.ToString
                                    calcul3.chiffre6.Text = chiffre4h.ToString

                                End If
                                calcul3.signe3.Text = "x"
                            Else

                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul3.chiffre5.Text = chiffre4h.ToString
                                        calcul3.chiffre6.Text = chiffre1b.ToString

                                    Else
                                        calcul3.chiffre5.Text = chiffre1b.ToString
                                        calcul3.chiffre6.Text = chiffre4h.ToString

                                    End If
                                    calcul3.signe3.Text = ":"


                                End If

                            End If
                        End If

                    End If

                End If


                ' Blank rows and total follow the same "/" rule as the other two forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre.ToString + " x"
                    calcul3.m2.Text = nombrechiffre.ToString + " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre.ToString + " x"
                        calcul3.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre.ToString + " x"
                        calcul3.m6.Text = nombrechiffre.ToString + " x"
                    End If


                End If

            End If


        End If

        ' Each accepted placement, from whichever attempt, adds one to compteurtriangle and shows
        ' it; rejected drops exit earlier and never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle.ToString

        End If

        ' No attempt snapped: the tile goes back to triangle48_2's position without any change to
        ' Enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_5.Top = triangle48_2.Top
            triangle48_5.Left = triangle48_2.Left
        End If


    End Sub

End Class
