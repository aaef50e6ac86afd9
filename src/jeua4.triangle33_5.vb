' Handles the release of the draggable triangle tile triangle33_5. It tries to attach the tile
' beside or above a tile already placed on Panel1, and checks side colours through
' couleur_triangle. When the tile is accepted, it opens a calculseul form with one arithmetic row
' for each matching side. Three anchor searches run in a fixed order: tile right of an anchor,
' tile left of an anchor, then tile above an anchor, and each later search runs only when the
' earlier ones found nothing. All searches share class-level fields: couleur1 and chiffre are set
' as keys before couleur_triangle and chiffrage are called, and couleur, chiffreg, chiffred and
' chiffreh are read after those calls.
Imports System.Media
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tiles are found by name, "triangle" &amp; n &amp; "_" &amp; k with n from 1 to 61, and a
    ''' tile counts as placed when its Enabled is False. This tile's three values are fixed below. A
    ''' neighbour's value is read through chiffrage with a key built from the neighbour's name plus
    ''' a side letter: g, d or h.
    ''' </summary>
    Private Sub triangle33_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_5.MouseUpEvent

        ' Right-click swaps this tile for its twin triangle33_6. The placement checks below do not
        ' run after a right release.
        If e.button = 2 Then
            ' The tile is only hidden, not removed, and its twin is raised above the other
            ' controls so it draws on top; _mouseDown is left as it was on this path.
            triangle33_5.Visible = 0
            triangle33_6.Visible = 1
            triangle33_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag; any other button except 2 still falls through
        ' to the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags restart at zero on every release. trg1, trg2 and trg3 record which anchor
        ' search succeeded, and trd* and trh* record whether a second side neighbour and a lower
        ' neighbour were found for that search. Later blocks read these flags to choose which
        ' calculseul rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own values: chiffre1g is paired with a neighbour's d value, chiffre1d with a
        ' neighbour's g value, and chiffre1b with a neighbour's h value, in every exercise built
        ' below.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 9

        ' First search: a placed tile with an even suffix (2, 4 or 6) that this tile was dropped
        ' just to the right of. The loops try 61 x 3 = 183 names and walk all of Panel1.Controls
        ' for each one, so a name with no matching control just finds nothing.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles lying above socle1 by at least one tile height can be
                        ' anchors. For example, with socle1.Top at 500 and a height of 50, a tile
                        ' at Top 440 qualifies and one at 460 does not. The side and lower
                        ' neighbour checks further down do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight characters of "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d"; a length of 12 simply
                            ' takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate before the position
                            ' test, so couleur holds the d-side colour of the tile just examined
                            ' when the test below reads it.
                            couleur_triangle()
                            ' Drop tolerance: the tile must lie within 10 pixels, both ways, of
                            ' the slot 30 pixels right of the anchor. Example: an anchor at Left
                            ' 200, Top 100 and a drop at Left 235, Top 95 give 235 - 230 = 5 and
                            ' 95 - 100 = -5. Both are in range, so the tile is accepted and
                            ' snapped.
                            If (triangle33_5.Top - ctrl.Top <= 10 And triangle33_5.Top - ctrl.Top >= -10 And triangle33_5.Left - (ctrl.Left + 30) <= 10 And triangle33_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d side accepts colour 3 or 4. The checks below require 2 or 4
                                ' on a g side and 1 or 4 on an h side, so colour 4 fits any side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The key is set in chiffre before chiffrage runs, and the
                                    ' value read back from chiffred becomes chiffre2d, the
                                    ' anchor's operand in row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the tile exactly on the anchor's grid, which
                                    ' the neighbour checks below depend on because they compare
                                    ' positions for exact equality. Disabling the tile then marks
                                    ' it as placed for later scans.
                                    triangle33_5.Top = ctrl.Top
                                    triangle33_5.Left = ctrl.Left + 30
                                    triangle33_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour returns the tile to triangle33_2's position
                                    ' and ends the handler, so no flag, counter or exercise
                                    ' changes for this drop.
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Runs only after an anchor was found on the left. Any placed even tile exactly 30 pixels
        ' to the right with the same Top is the other side neighbour. Its g side must accept the
        ' tile, and its value becomes chiffre3g for row 2.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Same key building as above, but with the g letter, because this
                                ' neighbour touches the tile from the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle33_5.Left + 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection here must also re-enable the tile, undoing the
                                        ' disable done when it snapped, so it can be dragged
                                        ' again.
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        triangle33_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour: a placed even tile exactly 53 pixels below at the same Left, whose h
        ' side must show colour 1 or 4. Its value becomes chiffre4h for row 3. For example, a tile
        ' snapped at Top 100 pairs with a tile at Top 153.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle33_5.Top + 53 = ctrl3.Top And triangle33_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side neighbour, the tile is re-enabled
                                        ' because it was disabled when it snapped to the anchor.
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        triangle33_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against placed tiles with odd suffixes (1, 3 or 5): if one sits at exactly
        ' this tile's position, the drop is undone. The name test skips triangle33_5 itself, which
        ' has an odd suffix and may now be disabled at that very spot. When no anchor was found,
        ' this compares the raw drop position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                ' The drop is undone before any exercise opens or the counter
                                ' moves, so a blocked placement leaves no trace beyond the earlier
                                ' flag changes.
                                triangle33_5.Enabled = True
                                triangle33_5.Top = triangle33_2.Top
                                triangle33_5.Left = triangle33_2.Left
                                triangle33_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A fresh calculseul form is created and shown for each accepted drop, and its labels are
        ' filled after Show. Row 1 always holds the anchor pair, and rows 2 and 3 depend on trd1
        ' and trh1.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation selects the exercise. 1 is addition in fixed order, 2 and 4 put whichever
            ' value compares greater first, and 3 is multiplication in random order. Example for
            ' operation 2 with chiffre2d = 4 and chiffre1g = 6: 4 > 6 is false, so the row reads 6
            ' - 4, and equal values also take the Else branch.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. A 1 puts the anchor's value first. Randomize reseeds from
                ' the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, so the dividend is
                ' never the smaller operand.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g value with this tile's d value, using the
            ' same ordering for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h value with chiffre1b, again with the same
            ' ordering for each operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" and gets its answer box disabled, so only real
            ' pairs can be answered.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both rows 2 and 3 are missing, which leaves row
            ' 1 as the single exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' With chiffremultiple at 1, each filled operand gets a multiplier label, for example
            ' "3 x" when nombrechiffre is 3. Labels for rows shown as "/" keep their designer
            ' text.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second search, tried only when the first found no anchor: the tile may sit 30 pixels
        ' left of a placed even tile whose g side shows colour 2 or 4. Example: an anchor at Left
        ' 200 and a drop at Left 162 give 162 - 170 = -8, inside ±10, so the tile snaps to Left
        ' 170.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle33_5.Top - ctrl.Top <= 10 And triangle33_5.Top - ctrl.Top >= -10 And triangle33_5.Left - (ctrl.Left - 30) <= 10 And triangle33_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g, the anchor's g value, later pairs with this
                                        ' tile's d value in row 1.
                                        chiffre2g = chiffreg
                                        triangle33_5.Top = ctrl.Top
                                        triangle33_5.Left = ctrl.Left - 30
                                        triangle33_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping, a placed tile exactly 30 more pixels to the left is the second side
            ' neighbour. Its d side must show 3 or 4, and its value becomes chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_5.Left - 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Re-enabling undoes the disable from the snap, as in
                                            ' the first search.
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower neighbour rule matches the first search: exactly 53 pixels below, h side
            ' colour 1 or 4, value stored in chiffre4h, flagged by trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle33_5.Top + 53 = ctrl3.Top And triangle33_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check repeats here because this search may have moved the tile to a new
            ' exact position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                    triangle33_5.Enabled = True
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    triangle33_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise rows for the left-hand search. Row 1 pairs chiffre2g with this tile's d
            ' value, row 2 pairs the far-left neighbour's chiffre3d with chiffre1g, and row 3
            ' pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random order for multiplication, drawn the same way as in the first search.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' The same "/" filling and box disabling as the first search, driven here by trd2
                ' and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third search, tried only when neither side search found an anchor: the tile may sit 53
        ' pixels above a placed even tile whose h side shows colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300, Left 120 and a drop at Top 250,
                                ' Left 125 give 250 - 300 + 53 = 3 and 125 - 120 = 5, both inside
                                ' ±10, so the tile snaps to Top 247, Left 120.
                                If triangle33_5.Top - ctrl.Top + 53 <= 10 And triangle33_5.Top - ctrl.Top + 53 >= -10 And triangle33_5.Left - ctrl.Left <= 10 And triangle33_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h value is saved as chiffre2h and is paired
                                        ' with this tile's chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle33_5.Top = ctrl.Top - 53
                                        triangle33_5.Left = ctrl.Left
                                        triangle33_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the tile placed above: exactly 30 pixels left at the same Top,
            ' with a d side of colour 3 or 4. Its value becomes chiffre3d and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_5.Left - 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour: exactly 30 pixels right at the same Top, with a g side of colour 2
            ' or 4. Its value goes to chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle33_5.Left + 30 = ctrl3.Left And triangle33_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again on the position chosen by this search.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                    triangle33_5.Enabled = True
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    triangle33_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 for the search above pairs chiffre2h with chiffre1b, and row 2 pairs chiffre3d
            ' with chiffre1g.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' The "/" rows and disabled boxes follow trd3 and trh3 the same way as in the
                ' earlier searches.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Multiplier labels are applied only to rows that were filled for this search.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Each accepted placement adds one to compteurtriangle and shows it in compteur; rejected
        ' drops leave earlier through Exit Sub and never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no search found an anchor, the handler has not disabled the tile, and it returns to
        ' triangle33_2's position, so a drop on empty board opens no exercise.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_5.Top = triangle33_2.Top
            triangle33_5.Left = triangle33_2.Left
        End If
    End Sub

End Class
