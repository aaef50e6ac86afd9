' Handles the mouse release of the draggable tile triangle9_3 on Panel1 and decides whether it
' snaps against tiles already placed there. A right click swaps it for triangle9_4. Otherwise
' three placements are tried in a fixed order, each only if the earlier ones snapped nothing: just
' right of a placed tile, just left of one, then one row above one. Each must lie within 10 pixels
' and have an accepted colour code on the touching edge, and a snapped tile then looks for further
' neighbours at exact offsets of 30 pixels sideways and 53 pixels down. A wrong colour or an exact
' overlap with another placed tile sends it back to the position of triangle9_2 and ends the
' handler. After a successful snap a new calculseul form lists one exercise per touching edge pair
' and the compteur label is advanced; the trg, trd, trh, chiffre and couleur variables, none
' declared in this method, carry results between these stages.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle9_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_3.MouseUpEvent

        ' Button value 2 is the right button. It swaps this tile for triangle9_4, and the rest of
        ' the handler does not run after the swap.
        If e.button = 2 Then

            triangle9_3.Visible = False
            triangle9_4.Visible = True
            triangle9_4.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown; any button other than 2, including 1, goes on to the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' Each release starts from zero: trg1, trg2 and trg3 record which of the three placements
        ' snapped, the trd flags whether a second side neighbour was found and the trh flags
        ' whether a neighbour below was found. The exercise forms and the counter read only these
        ' flags, so values left from an earlier release would add rows that do not belong to this
        ' drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this tile's edges: chiffre1g is paired with a neighbour on the left,
        ' chiffre1d with a neighbour on the right and chiffre1b with a neighbour below, so 5, 4
        ' and 9 are the tile's own operands in every exercise built here.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 9

        ' Candidates are found by rebuilding names triangle<a>_<b> for a from 1 to 61 and b in 2,
        ' 4 and 6, for example triangle12_4, then scanning Panel1.Controls for that name, so each
        ' name costs a full pass over the panel. Odd suffixes, this tile's own kind, are never
        ' candidates in this search.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A tile counts as placed only when disabled, the state this handler gives
                        ' triangle9_3 after a snap, and only if it lies above the line one tile
                        ' height over socle1; with socle1.Top at 500 and a height of 53, only
                        ' tiles with Top less than 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 yields couleur1 = "coul12_4d", the key for that tile's
                            ' right edge. couleur_triangle is called with it before the distance
                            ' test, and the colour check below reads couleur afterwards, so this
                            ' call must stay ahead of that check.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Accepts the tile when it lies within 10 pixels, both ways, of the
                            ' spot just right of ctrl, which is ctrl.Left + 30 on the same Top.
                            ' Example: ctrl at Top 105, Left 220 gives a target of Left 250; a
                            ' drop at Top 112, Left 245 differs by 7 and -5 and is accepted.
                            If triangle9_3.Top - ctrl.Top <= 10 And triangle9_3.Top - ctrl.Top >= -10 And triangle9_3.Left - (ctrl.Left + 30) <= 10 And triangle9_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 are accepted for a right edge; the other searches
                                ' accept 2 or 4 for left edges and 3 or 4 for bottom edges, so 4
                                ' fits any side.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre receives the same edge key before chiffrage is
                                    ' called, and chiffred is read right after it into chiffre2d,
                                    ' the operand that row 1 of the exercise shows.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is set exactly onto the target rather than left at
                                    ' the drop point, because the neighbour and overlap searches
                                    ' that follow compare coordinates with plain equality.
                                    triangle9_3.Top = ctrl.Top
                                    triangle9_3.Left = (ctrl.Left + 30)
                                    ' Disabling marks triangle9_3 as placed, the same state the
                                    ' searches require of other tiles; the overlap check later
                                    ' must therefore exclude it by name.
                                    triangle9_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A tile within reach but with the wrong colour code goes back
                                    ' to the position of triangle9_2 and the handler ends at once,
                                    ' so neither of the other two placements is tried and the
                                    ' counter stays as it was.
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a


        ' Runs only after a snap to the right of a neighbour. It looks for a second placed tile
        ' exactly 30 pixels further right on the same Top; no tolerance is used here, so only
        ' tiles sitting on exact coordinates are found.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key now ends in g, the left edge of the candidate, which is
                                ' the edge facing triangle9_3's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle9_3.Left + 30) = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                    ' Left edges accept code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the neighbour's left-edge number, later
                                        ' paired with chiffre1d in row 2, and trd1 switches that
                                        ' row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' By this point the snap has already disabled triangle9_3,
                                        ' so sending it home also re-enables it; otherwise it
                                        ' would stay marked as placed at the position of
                                        ' triangle9_2.
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        triangle9_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If
        ' Same idea for the row below: Top + 53 on the same Left. A tile snapped at Top 105, Left
        ' 250 finds a placed tile at Top 158, Left 250, whose h edge must carry code 3 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle9_3.Top + 53) = ctrl3.Top And triangle9_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is paired with chiffre1b in row 3, and trh1
                                        ' switches that row on.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        triangle9_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap guard: any placed tile with suffix 1, 3 or 5 on exactly the same Top and Left
        ' means the spot is taken, so the tile is re-enabled and sent home. The name test is
        ' needed because triangle9_3 is itself odd-suffixed and, once snapped, disabled, so it
        ' would always match itself. This guard also runs when nothing snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                triangle9_3.Enabled = True
                                triangle9_3.Top = triangle9_2.Top
                                triangle9_3.Left = triangle9_2.Left
                                triangle9_3.Enabled = True
                                ' Leaving here skips the exercise form and the counter even though
                                ' trg1 may already be 1.
                                Exit Sub
                            End If

                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        If trg1 = 1 Then
            ' A fresh calculseul form is created and shown for every successful snap; its fields
            ' are filled after Show, and row 1 always pairs the left neighbour's chiffre2d with
            ' this tile's chiffre1g.
            Dim calculseul2 As New calculseul
            calculseul2.Show()

            ' operation selects the exercise type, as the signs written show: 1 addition, 2
            ' subtraction, 3 multiplication, 4 division.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first: with chiffre2d = 3
                ' and chiffre1g = 5 the row reads 5 - 3, with chiffre2d = 7 it reads 7 - 5. When
                ' the two compare equal the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication only randomises the operand order: Randomize reseeds and Int(2 *
                ' Rnd() + 1) is 1 or 2, for example Rnd 0.37 gives Int(1.74) = 1 and Rnd 0.8 gives
                ' Int(2.6) = 2.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If

                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, the operand that compares
                ' greater first; with chiffre2d = 8 and chiffre1g = 5 the row reads 8 : 5.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If


            ' Row 2 is filled only when a second side neighbour was found; it pairs chiffre3g with
            ' this tile's chiffre1d under the same four operation rules.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If

                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If

                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b, again only when that
            ' neighbour exists.
            If trh1 = 1 Then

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

            ' A row without a neighbour shows slashes and its result box is disabled, so no answer
            ' can be typed there.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If

            ' The total box is kept only when at least one extra row exists; with row 1 alone it
            ' shows a slash and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If

            ' With chiffremultiple set to 1, each operand shown gets a multiplier label built from
            ' nombrechiffre; for nombrechiffre 3 each reads "3 x". Rows shown as slashes get no
            ' label.
            If chiffremultiple = 1 Then

                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' *****************************************************************************************************************************************************************************************
        If trg1 = 0 Then


            ' Second placement, tried only when the first snapped nothing: the tile is now matched
            ' against the spot just left of a placed tile, ctrl.Left - 30, and the candidate's
            ' left edge, key ending in g, must carry code 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Top 105, Left 250 gives a target of Left 220; a
                                ' drop at Top 100, Left 228 differs by -5 and 8 and is accepted,
                                ' then snapped to Top 105, Left 220.
                                If triangle9_3.Top - ctrl.Top <= 10 And triangle9_3.Top - ctrl.Top >= -10 And triangle9_3.Left - (ctrl.Left - 30) <= 10 And triangle9_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_3.Top = ctrl.Top
                                        triangle9_3.Left = (ctrl.Left - 30)
                                        triangle9_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        ' Same early return as in the first placement: the tile
                                        ' was not yet disabled, so only its position is restored.
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' With the first neighbour on the right, a second one is sought exactly 30 pixels to
            ' the left on the same Top; its right edge, key ending in d, must carry code 1 or 4,
            ' and its number goes to chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle9_3.Left - 30) = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If
            ' The neighbour below is searched exactly as in the first placement and fills the same
            ' chiffre4h, with trh2 as its flag.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle9_3.Top + 53) = ctrl3.Top And triangle9_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If


            ' Same overlap guard as after the first placement; an exit here leaves trg2 set but
            ' skips the form and the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                    triangle9_3.Enabled = True
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    triangle9_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Exercise form for the second placement: row 1 pairs the right-hand neighbour's
            ' chiffre2g with this tile's right-edge number chiffre1d, and row 2 pairs the
            ' left-hand neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2g
                    calculseul3.chiffre2.Text = chiffre1d
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' Row 2 follows the same operation rules as in the first form, only with chiffre3d
                ' and chiffre1g.
                If trd2 = 1 Then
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

                ' Row 3 is built as in the first form, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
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

                ' Slashes and disabled result boxes mark missing rows, keyed on trd2 and trh2 this
                ' time.
                If trd2 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If


                ' Multiplier labels as in the first form, shown only for rows that have a
                ' neighbour.
                If chiffremultiple = 1 Then

                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        ' ****************************************************************************************************************************************************************
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement snapped: the tile is matched
            ' against the spot one row above a placed tile. (triangle9_3.Top - ctrl.Top + 53) near
            ' zero means Top is about ctrl.Top - 53; with ctrl at Top 300 and Left 220, any Top
            ' from 237 to 257 and Left from 210 to 230 is accepted. The candidate's h edge must
            ' carry code 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle9_3.Top - ctrl.Top + 53) <= 10 And (triangle9_3.Top - ctrl.Top + 53) >= -10 And triangle9_3.Left - ctrl.Left <= 10 And triangle9_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapped to exactly 53 pixels above the tile it rests on,
                                        ' on the same Left.
                                        triangle9_3.Top = (ctrl.Top - 53)
                                        triangle9_3.Left = (ctrl.Left)
                                        triangle9_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' Once resting on a tile, the placed tile looks for a side neighbour exactly 30 pixels
            ' to the left, whose right edge d must carry code 1 or 4; its number goes to
            ' chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle9_3.Left - 30) = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If


            ' Right-hand neighbour search at exactly 30 pixels to the right, left edge g with code
            ' 2 or 4; finding one sets trd3, the same flag the left-hand search uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle9_3.Left + 30) = ctrl3.Left And triangle9_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' Same overlap guard; an exit here leaves trg3 set but skips the form and the counter.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                    triangle9_3.Enabled = True
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    triangle9_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Exercise form for the third placement: row 1 pairs the lower tile's chiffre2h with
            ' this tile's chiffre1b, and row 2 uses chiffre3d against chiffre1g whenever trd3 is
            ' 1.
            If trg3 = 1 Then
                Dim calculseul4 As New calculseul
                calculseul4.Show()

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

                ' Nothing on this path sets trh3, so after the reset at the top it stays 0, this
                ' block is skipped and row 3 is filled with slashes below.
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

                ' Missing rows are marked with slashes as in the other forms, keyed on trd3 and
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


                ' Multiplier labels only for the rows that have a neighbour, as in the other
                ' forms.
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
        '       **********************************************************************************************************************************************************************


        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Reached only when no earlier Exit Sub fired, so a drop counts once and only when one
            ' of the three placements snapped; compteur shows the running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement snapped, so the tile goes back to the position of triangle9_2; on this path
        ' it was never disabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_3.Top = triangle9_2.Top
            triangle9_3.Left = triangle9_2.Left
        End If

    End Sub
End Class
