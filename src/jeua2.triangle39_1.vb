' Handles the release of a draggable triangle tile on Panel1 and tries to snap it against a tile
' already placed there, then opens a calculseul form with the arithmetic pairs formed by the
' touching sides. Three placement modes are tried in a fixed order: the tile to the right of an
' anchor, then to its left, then above it. A later mode runs only when every earlier one failed to
' snap. Each mode checks side colours through couleur_triangle, reads side numbers through
' chiffrage, and rejects a spot already held by another tile. Both helpers communicate only
' through shared form fields (couleur1, couleur, chiffre, chiffred/chiffreg/chiffreh). A failed
' placement returns the tile to the position of its twin, triangle39_2.
Imports AxTransPicture

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over the tile. A disabled tile (Enabled = False) counts as
    ''' placed, both for this tile and for every candidate neighbour scanned below.
    ''' </summary>
    Private Sub triangle39_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) _
	Handles triangle39_1.MouseUpEvent
' At most one of t1, t2 or t3 is ever created per release, because the second mode runs only when
' trg1 stayed 0 and the third only when trg1 and trg2 both stayed 0.
Dim t1 As calculseul
Dim t2 As calculseul
Dim t3 As calculseul
' The right button swaps which of the two tiles is visible. The handler leaves here, so the
' placement checks below do not run on a right-button release.
If e.button = 2 Then
    triangle39_1.Visible = False
    triangle39_2.Visible = True
    triangle39_2.BringToFront()
    Exit Sub
End If
' Only the left button clears the drag flag. Any other button that is not the right one still
' falls through to the placement logic without clearing it.
If e.button = 1 Then
    _mouseDown = False
End If
' These form-level flags record which mode snapped (trg1/2/3) and which extra neighbours matched
' (trd*, trh*). They are zeroed first so a previous release cannot leave a stale flag that would
' open a form or add to the counter.
trg1 = 0
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0
' The tile's own side numbers: left 6, right 9, bottom 3. Each one is later paired with the number
' on the facing side of a neighbour.
chiffre1g = 6
chiffre1d = 9
chiffre1b = 3
' Mode 1, the tile placed to the right of an anchor. The candidate anchors are the controls named
' triangle{a}_{b}, with a from 1 to 61 and b in 2, 4, 6. Each name is resolved by a linear scan of
' Panel1.Controls.
For a = 1 To 61
    For b = 2 To 6 Step 2
        triangle = "triangle" & a & "_" & b
        For Each ctrl In Panel1.Controls
            If ctrl.Name = triangle Then
                ' Only placed tiles count as anchors, and only when their top edge is more than
                ' one tile height above socle1's top, so tiles lying in that lower band are
                ' skipped.
                If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                    ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                    ' "triangle12_4" becomes the key "coul12_4d" for the anchor's right side.
                    ' couleur_triangle takes the key from couleur1 and leaves its answer in
                    ' couleur.
                    couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                    couleur_triangle()
                    ' Snap window of ±10 pixels around the spot 30 pixels right of the anchor.
                    ' Example: anchor at Left 100, Top 200 and a release at Left 137, Top 205 give
                    ' 7 and 5, both inside the window, so the tile snaps to Left 130, Top 200.
                    If triangle39_1.Top - ctrl.Top <= 10 And triangle39_1.Top - ctrl.Top >= -10 And triangle39_1.Left - (ctrl.Left + 30) <= 10 And _
                    triangle39_1.Left - (ctrl.Left + 30) >= -10 Then
                        ' The anchor's right side accepts colour 1 or 4. Colour 4 is accepted by
                        ' every side test in this handler.
                        If couleur = 1 Or couleur = 4 Then
                            chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                            ' chiffrage reads the key from chiffre and returns the side value in
                            ' chiffred. That value is copied to chiffre2d at once, before the next
                            ' call to chiffrage overwrites it.
                            chiffrage()
                            chiffre2d = chiffred
                            ' Snapping sets exact coordinates, which lets the neighbour checks
                            ' below use strict equality. The scan keeps running after a snap, so
                            ' later anchors are compared against the snapped position.
                            triangle39_1.Top = ctrl.Top
                            triangle39_1.Left = ctrl.Left + 30
                            triangle39_1.Enabled = False
                            trg1 = 1
                        Else
                            ' A colour mismatch inside the window sends the tile back to its
                            ' twin's spot and ends the handler. No form opens and the counter does
                            ' not move.
                            triangle39_1.Top = triangle39_2.Top
                            triangle39_1.Left = triangle39_2.Left
                            Exit Sub
                        End If
                    End If
                End If
            End If
        Next
    Next
Next
' After a snap, look for a placed tile exactly 30 pixels to the right on the same row. Its left
' side ("g") must be colour 3 or 4.
If trg1 = 1 Then
    For c = 1 To 61
        For d = 2 To 6 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In Panel1.Controls
                If ctrl2.Name = triangle2 Then
                    If ctrl2.Enabled = False Then
                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                        couleur_triangle()
                        ' Exact match only, which relies on every placed tile having been snapped
                        ' to the same 30-pixel grid.
                        If triangle39_1.Left + 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                chiffrage()
                                chiffre3g = chiffreg
                                trd1 = 1
                            Else
                                ' The tile was disabled when it snapped, so a rejection must
                                ' re-enable it. Otherwise it would stay marked as placed at its
                                ' twin's position.
                                triangle39_1.Top = triangle39_2.Top
                                triangle39_1.Left = triangle39_2.Left
                                triangle39_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next
        Next
    Next
End If
' Look for a placed tile exactly 53 pixels below at the same Left. Its top side ("h") must be
' colour 2 or 4, and its value goes to chiffre4h.
If trg1 = 1 Then
    For f = 1 To 61
        For g = 2 To 6 Step 2
            triangle3 = "triangle" & f & "_" & g
            For Each ctrl3 In Panel1.Controls
                If ctrl3.Name = triangle3 Then
                    If ctrl3.Enabled = False Then
                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                        couleur_triangle()
                        If triangle39_1.Top + 53 = ctrl3.Top And triangle39_1.Left = ctrl3.Left Then
                            If couleur = 2 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                chiffrage()
                                chiffre4h = chiffreh
                                trh1 = 1
                            Else
                                triangle39_1.Top = triangle39_2.Top
                                triangle39_1.Left = triangle39_2.Left
                                triangle39_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next
        Next
    Next
End If
' Overlap guard over the names ending in _1, _3 or _5. If any such placed tile already sits at
' exactly this position, the placement is undone. This guard runs even when nothing snapped.
For h = 1 To 61
    For i = 1 To 5 Step 2
        triangle4 = "triangle" & h & "_" & i
        For Each ctrl4 In Panel1.Controls
            If ctrl4.Name = triangle4 Then
                If ctrl4.Enabled = False Then
                    ' When h = 39 and i = 1 the scan reaches this very tile, which is disabled
                    ' after a snap and always matches its own position. The name test keeps it
                    ' from rejecting itself.
                    If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And ctrl4.Name <> "triangle39_1" Then
                        triangle39_1.Enabled = True
                        triangle39_1.Top = triangle39_2.Top
                        triangle39_1.Left = triangle39_2.Left
                        triangle39_1.Enabled = True
                        Exit Sub
                    End If
                End If
            End If
        Next
    Next
Next
' Opens a calculseul form and fills up to three pairs. Pair 1 is the anchor's value with this
' tile's left number, pair 2 the right neighbour with this tile's right number, pair 3 the bottom
' neighbour with this tile's bottom number.
If trg1 = 1 Then
    t1 = New calculseul
    t1.Show()
    ' operation picks the sign: 1 is "+" with a fixed order, 2 is "-" and 4 is ":" with the
    ' operand that compares greater placed first, and 3 is "x" with a random order.
    If operation = 1 Then
        t1.chiffre1.Text = chiffre2d
        t1.chiffre2.Text = chiffre1g
        t1.signe1.Text = "+"
    ElseIf operation = 2 Then
        If chiffre2d > chiffre1g Then
            t1.chiffre1.Text = chiffre2d
            t1.chiffre2.Text = chiffre1g
        Else
            t1.chiffre1.Text = chiffre1g
            t1.chiffre2.Text = chiffre2d
        End If
        t1.signe1.Text = "-"
    ElseIf operation = 3 Then
        Randomize()
        ' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2. Each operand
        ' order for the product is therefore equally likely.
        mul = Int((2 * Rnd()) + 1)
        If mul = 1 Then
            t1.chiffre1.Text = chiffre2d
            t1.chiffre2.Text = chiffre1g
        Else
            t1.chiffre1.Text = chiffre1g
            t1.chiffre2.Text = chiffre2d
        End If
        t1.signe1.Text = "x"
    ElseIf operation = 4 Then
        If chiffre2d > chiffre1g Then
            t1.chiffre1.Text = chiffre2d
            t1.chiffre2.Text = chiffre1g
        Else
            t1.chiffre1.Text = chiffre1g
            t1.chiffre2.Text = chiffre2d
        End If
        t1.signe1.Text = ":"
    End If
    ' Filled only when the right neighbour matched. Pair 2 joins that neighbour's left value with
    ' this tile's right number 9.
    If trd1 = 1 Then
        If operation = 1 Then
            t1.chiffre3.Text = chiffre3g
            t1.chiffre4.Text = chiffre1d
            t1.signe2.Text = "+"
        ElseIf operation = 2 Then
            If chiffre3g > chiffre1d Then
                t1.chiffre3.Text = chiffre3g
                t1.chiffre4.Text = chiffre1d
            Else
                t1.chiffre3.Text = chiffre1d
                t1.chiffre4.Text = chiffre3g
            End If
            t1.signe2.Text = "-"
        ElseIf operation = 3 Then
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
                t1.chiffre3.Text = chiffre3g
                t1.chiffre4.Text = chiffre1d
            Else
                t1.chiffre3.Text = chiffre1d
                t1.chiffre4.Text = chiffre3g
            End If
            t1.signe2.Text = "x"
        ElseIf operation = 4 Then
            If chiffre3g > chiffre1d Then
                t1.chiffre3.Text = chiffre3g
                t1.chiffre4.Text = chiffre1d
            Else
                t1.chiffre3.Text = chiffre1d
                t1.chiffre4.Text = chiffre3g
            End If
            t1.signe2.Text = ":"
        End If
    End If
    ' Filled only when the bottom neighbour matched. Pair 3 joins that neighbour's top value with
    ' this tile's bottom number 3.
    If trh1 = 1 Then
        If operation = 1 Then
            t1.chiffre5.Text = chiffre4h
            t1.chiffre6.Text = chiffre1b
            t1.signe3.Text = "+"
        ElseIf operation = 2 Then
            If chiffre4h > chiffre1b Then
                t1.chiffre5.Text = chiffre4h
                t1.chiffre6.Text = chiffre1b
            Else
                t1.chiffre5.Text = chiffre1b
                t1.chiffre6.Text = chiffre4h
            End If
            t1.signe3.Text = "-"
        ElseIf operation = 3 Then
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
                t1.chiffre5.Text = chiffre4h
                t1.chiffre6.Text = chiffre1b
            Else
                t1.chiffre5.Text = chiffre1b
                t1.chiffre6.Text = chiffre4h
            End If
            t1.signe3.Text = "x"
        ElseIf operation = 4 Then
            If chiffre4h > chiffre1b Then
                t1.chiffre5.Text = chiffre4h
                t1.chiffre6.Text = chiffre1b
            Else
                t1.chiffre5.Text = chiffre1b
                t1.chiffre6.Text = chiffre4h
            End If
            t1.signe3.Text = ":"
        End If
    End If
    ' A missing neighbour shows "/" in both operand boxes and disables its result box, so only
    ' real pairs can be answered.
    If trd1 = 0 Then
        t1.chiffre3.Text = "/"
        t1.chiffre4.Text = "/"
        t1.resultat2.Text = "/"
        t1.resultat2.Enabled = False
    End If
    If trh1 = 0 Then
        t1.chiffre5.Text = "/"
        t1.chiffre6.Text = "/"
        t1.resultat3.Text = "/"
        t1.resultat3.Enabled = False
    End If
    ' With only the first pair present, the total box is blanked and disabled as well.
    If trd1 = 0 And trh1 = 0 Then
        t1.total.Text = "/"
        t1.total.Enabled = False
    End If
    ' When chiffremultiple is 1, each operand that is present gets a multiplier label made from
    ' nombrechiffre followed by " x". Labels of absent pairs are left untouched.
    If chiffremultiple = 1 Then
        t1.m1.Text = nombrechiffre & " " & "x"
        t1.m2.Text = nombrechiffre & " " & "x"
        If trd1 = 1 Then
            t1.m3.Text = nombrechiffre & " " & "x"
            t1.m4.Text = nombrechiffre & " " & "x"
        End If
        If trh1 = 1 Then
            t1.m5.Text = nombrechiffre & " " & "x"
            t1.m6.Text = nombrechiffre & " " & "x"
        End If
    End If
End If
' Mode 2, tried only when mode 1 did not snap: the tile placed to the left of an anchor. The same
' anchor filter and ±10 pixel window apply.
If trg1 = 0 Then
    For a = 1 To 61
        For b = 2 To 6 Step 2
            triangle = "triangle" & a & "_" & b
            For Each ctrl In Panel1.Controls
                If ctrl.Name = triangle Then
                    If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                        couleur_triangle()
                        ' The target spot is 30 pixels left of the anchor. Example: anchor at Left
                        ' 100 and a release at Left 64 give 64 - 70 = -6, inside the window, so
                        ' the tile snaps to Left 70.
                        If triangle39_1.Top - ctrl.Top <= 10 And triangle39_1.Top - ctrl.Top >= -10 And triangle39_1.Left - (ctrl.Left - 30) <= 10 And _
                        triangle39_1.Left - (ctrl.Left - 30) >= -10 Then
                            ' This tile's right side now faces the anchor's left side, so the
                            ' anchor's "g" colour is tested and its value lands in chiffre2g.
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                chiffrage()
                                chiffre2g = chiffreg
                                triangle39_1.Top = ctrl.Top
                                triangle39_1.Left = ctrl.Left - 30
                                triangle39_1.Enabled = False
                                trg2 = 1
                                ' Within this handler, gauche is set only here, when a left-side
                                ' placement succeeds.
                                gauche = 1
                            Else
                                triangle39_1.Top = triangle39_2.Top
                                triangle39_1.Left = triangle39_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next
        Next
    Next
    ' A placed tile exactly 30 pixels further left faces this tile's left side. Its right side
    ' ("d") must be colour 1 or 4, and its value goes to chiffre3d.
    If trg2 = 1 Then
        For c = 1 To 61
            For d = 2 To 6 Step 2
                triangle2 = "triangle" & c & "_" & d
                For Each ctrl2 In Panel1.Controls
                    If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                            couleur_triangle()
                            If triangle39_1.Left - 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                    chiffrage()
                                    chiffre3d = chiffred
                                    trd2 = 1
                                Else
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
    End If
    ' The bottom-neighbour test is the same as in mode 1, 53 pixels below, and it also writes
    ' chiffre4h.
    If trg2 = 1 Then
        For f = 1 To 61
            For g = 2 To 6 Step 2
                triangle3 = "triangle" & f & "_" & g
                For Each ctrl3 In Panel1.Controls
                    If ctrl3.Name = triangle3 Then
                        If ctrl3.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                            couleur_triangle()
                            If triangle39_1.Top + 53 = ctrl3.Top And triangle39_1.Left = ctrl3.Left Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                    chiffrage()
                                    chiffre4h = chiffreh
                                    trh2 = 1
                                Else
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
    End If
    ' The overlap guard is repeated so that a left-side snap onto an occupied odd-suffix spot is
    ' undone.
    For h = 1 To 61
        For i = 1 To 5 Step 2
            triangle4 = "triangle" & h & "_" & i
            For Each ctrl4 In Panel1.Controls
                If ctrl4.Name = triangle4 Then
                    If ctrl4.Enabled = False Then
                        If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And ctrl4.Name <> "triangle39_1" Then
                            triangle39_1.Enabled = True
                            triangle39_1.Top = triangle39_2.Top
                            triangle39_1.Left = triangle39_2.Left
                            triangle39_1.Enabled = True
                            Exit Sub
                        End If
                    End If
                End If
            Next
        Next
    Next
    ' The pairs are mirrored from mode 1: the anchor value meets this tile's right number 9, and
    ' the far-left neighbour meets its left number 6.
    If trg2 = 1 Then
        t2 = New calculseul
        t2.Show()
        If operation = 1 Then
            t2.chiffre1.Text = chiffre2g
            t2.chiffre2.Text = chiffre1d
            t2.signe1.Text = "+"
        ElseIf operation = 2 Then
            If chiffre2g > chiffre1d Then
                t2.chiffre1.Text = chiffre2g
                t2.chiffre2.Text = chiffre1d
            Else
                t2.chiffre1.Text = chiffre1d
                t2.chiffre2.Text = chiffre2g
            End If
            t2.signe1.Text = "-"
        ElseIf operation = 3 Then
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
                t2.chiffre1.Text = chiffre2g
                t2.chiffre2.Text = chiffre1d
            Else
                t2.chiffre1.Text = chiffre1d
                t2.chiffre2.Text = chiffre2g
            End If
            t2.signe1.Text = "x"
        ElseIf operation = 4 Then
            If chiffre2g > chiffre1d Then
                t2.chiffre1.Text = chiffre2g
                t2.chiffre2.Text = chiffre1d
            Else
                t2.chiffre1.Text = chiffre1d
                t2.chiffre2.Text = chiffre2g
            End If
            t2.signe1.Text = ":"
        End If
        ' Pair 2 is filled only when the far-left neighbour matched. The ordering rules per
        ' operation are the same as for pair 1.
        If trd2 = 1 Then
            If operation = 1 Then
                t2.chiffre3.Text = chiffre3d
                t2.chiffre4.Text = chiffre1g
                t2.signe2.Text = "+"
            ElseIf operation = 2 Then
                If chiffre3d > chiffre1g Then
                    t2.chiffre3.Text = chiffre3d
                    t2.chiffre4.Text = chiffre1g
                Else
                    t2.chiffre3.Text = chiffre1g
                    t2.chiffre4.Text = chiffre3d
                End If
                t2.signe2.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    t2.chiffre3.Text = chiffre3d
                    t2.chiffre4.Text = chiffre1g
                Else
                    t2.chiffre3.Text = chiffre1g
                    t2.chiffre4.Text = chiffre3d
                End If
                t2.signe2.Text = "x"
            ElseIf operation = 4 Then
                If chiffre3d > chiffre1g Then
                    t2.chiffre3.Text = chiffre3d
                    t2.chiffre4.Text = chiffre1g
                Else
                    t2.chiffre3.Text = chiffre1g
                    t2.chiffre4.Text = chiffre3d
                End If
                t2.signe2.Text = ":"
            End If
        End If
        ' Pair 3 uses the bottom neighbour found in this mode, with the bottom number 3.
        If trh2 = 1 Then
            If operation = 1 Then
                t2.chiffre5.Text = chiffre4h
                t2.chiffre6.Text = chiffre1b
                t2.signe3.Text = "+"
            ElseIf operation = 2 Then
                If chiffre4h > chiffre1b Then
                    t2.chiffre5.Text = chiffre4h
                    t2.chiffre6.Text = chiffre1b
                Else
                    t2.chiffre5.Text = chiffre1b
                    t2.chiffre6.Text = chiffre4h
                End If
                t2.signe3.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    t2.chiffre5.Text = chiffre4h
                    t2.chiffre6.Text = chiffre1b
                Else
                    t2.chiffre5.Text = chiffre1b
                    t2.chiffre6.Text = chiffre4h
                End If
                t2.signe3.Text = "x"
            ElseIf operation = 4 Then
                If chiffre4h > chiffre1b Then
                    t2.chiffre5.Text = chiffre4h
                    t2.chiffre6.Text = chiffre1b
                Else
                    t2.chiffre5.Text = chiffre1b
                    t2.chiffre6.Text = chiffre4h
                End If
                t2.signe3.Text = ":"
            End If
        End If
        ' Blank and disable the boxes of any pair whose neighbour was not found, as in mode 1.
        If trd2 = 0 Then
            t2.chiffre3.Text = "/"
            t2.chiffre4.Text = "/"
            t2.resultat2.Text = "/"
            t2.resultat2.Enabled = False
        End If
        If trh2 = 0 Then
            t2.chiffre5.Text = "/"
            t2.chiffre6.Text = "/"
            t2.resultat3.Text = "/"
            t2.resultat3.Enabled = False
        End If
        If trd2 = 0 And trh2 = 0 Then
            t2.total.Text = "/"
            t2.total.Enabled = False
        End If
        ' The multiplier labels follow the same rule as mode 1, applied to form t2.
        If chiffremultiple = 1 Then
            t2.m1.Text = nombrechiffre & " " & "x"
            t2.m2.Text = nombrechiffre & " " & "x"
            If trd2 = 1 Then
                t2.m3.Text = nombrechiffre & " " & "x"
                t2.m4.Text = nombrechiffre & " " & "x"
            End If
            If trh2 = 1 Then
                t2.m5.Text = nombrechiffre & " " & "x"
                t2.m6.Text = nombrechiffre & " " & "x"
            End If
        End If
    End If
End If
' Mode 3, tried only when neither side placement snapped: the tile sits 53 pixels above an anchor,
' with its bottom facing the anchor's top.
If trg1 = 0 And trg2 = 0 Then
    For a = 1 To 61
        For b = 2 To 6 Step 2
            triangle = "triangle" & a & "_" & b
            For Each ctrl In Panel1.Controls
                If ctrl.Name = triangle Then
                    If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                        couleur_triangle()
                        ' The + 53 moves the target spot 53 pixels above the anchor. Example:
                        ' anchor at Top 200, Left 100 and a release at Top 150, Left 95 give 3 and
                        ' -5, so the tile snaps to Top 147, Left 100.
                        If triangle39_1.Top - ctrl.Top + 53 <= 10 And triangle39_1.Top - ctrl.Top + 53 >= -10 And triangle39_1.Left - ctrl.Left <= 10 And _
                        triangle39_1.Left - ctrl.Left >= -10 Then
                            ' The anchor's top side ("h") must be colour 2 or 4. Its value goes to
                            ' chiffre2h and pairs with this tile's bottom number.
                            If couleur = 2 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                chiffrage()
                                chiffre2h = chiffreh
                                triangle39_1.Top = ctrl.Top - 53
                                triangle39_1.Left = ctrl.Left
                                triangle39_1.Enabled = False
                                trg3 = 1
                            Else
                                triangle39_1.Top = triangle39_2.Top
                                triangle39_1.Left = triangle39_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next
        Next
    Next
    ' After an upward snap, a placed tile 30 pixels to the left is checked. Its right side ("d")
    ' must be colour 1 or 4.
    If trg3 = 1 Then
        For c = 1 To 61
            For d = 2 To 6 Step 2
                triangle2 = "triangle" & c & "_" & d
                For Each ctrl2 In Panel1.Controls
                    If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                            couleur_triangle()
                            If triangle39_1.Left - 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                    chiffrage()
                                    chiffre3d = chiffred
                                    trd3 = 1
                                Else
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
    End If
    ' A placed tile 30 pixels to the right is checked as well. Its left side ("g") must be colour
    ' 3 or 4, it stores chiffre3g, and it sets the same trd3 flag.
    If trg3 = 1 Then
        For f = 1 To 61
            For g = 2 To 6 Step 2
                triangle3 = "triangle" & f & "_" & g
                For Each ctrl3 In Panel1.Controls
                    If ctrl3.Name = triangle3 Then
                        If ctrl3.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                            couleur_triangle()
                            If triangle39_1.Left + 30 = ctrl3.Left And triangle39_1.Top = ctrl3.Top Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd3 = 1
                                Else
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
    End If
    ' The overlap guard is repeated for the upward placement.
    For h = 1 To 61
        For i = 1 To 5 Step 2
            triangle4 = "triangle" & h & "_" & i
            For Each ctrl4 In Panel1.Controls
                If ctrl4.Name = triangle4 Then
                    If ctrl4.Enabled = False Then
                        If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And ctrl4.Name <> "triangle39_1" Then
                            triangle39_1.Enabled = True
                            triangle39_1.Top = triangle39_2.Top
                            triangle39_1.Left = triangle39_2.Left
                            triangle39_1.Enabled = True
                            Exit Sub
                        End If
                    End If
                End If
            Next
        Next
    Next
    ' Form t3 pairs the anchor's top value with this tile's bottom number 3 as its first pair.
    If trg3 = 1 Then
        t3 = New calculseul
        t3.Show()
        If operation = 1 Then
            t3.chiffre1.Text = chiffre2h
            t3.chiffre2.Text = chiffre1b
            t3.signe1.Text = "+"
        ElseIf operation = 2 Then
            If chiffre2h > chiffre1b Then
                t3.chiffre1.Text = chiffre2h
                t3.chiffre2.Text = chiffre1b
            Else
                t3.chiffre1.Text = chiffre1b
                t3.chiffre2.Text = chiffre2h
            End If
            t3.signe1.Text = "-"
        ElseIf operation = 3 Then
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
                t3.chiffre1.Text = chiffre2h
                t3.chiffre2.Text = chiffre1b
            Else
                t3.chiffre1.Text = chiffre1b
                t3.chiffre2.Text = chiffre2h
            End If
            t3.signe1.Text = "x"
        ElseIf operation = 4 Then
            If chiffre2h > chiffre1b Then
                t3.chiffre1.Text = chiffre2h
                t3.chiffre2.Text = chiffre1b
            Else
                t3.chiffre1.Text = chiffre1b
                t3.chiffre2.Text = chiffre2h
            End If
            t3.signe1.Text = ":"
        End If
        ' Pair 2 is filled when trd3 was set by either side-neighbour check, and it is built from
        ' chiffre3d and this tile's left number.
        If trd3 = 1 Then
            If operation = 1 Then
                t3.chiffre3.Text = chiffre3d
                t3.chiffre4.Text = chiffre1g
                t3.signe2.Text = "+"
            ElseIf operation = 2 Then
                If chiffre3d > chiffre1g Then
                    t3.chiffre3.Text = chiffre3d
                    t3.chiffre4.Text = chiffre1g
                Else
                    t3.chiffre3.Text = chiffre1g
                    t3.chiffre4.Text = chiffre3d
                End If
                t3.signe2.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    t3.chiffre3.Text = chiffre3d
                    t3.chiffre4.Text = chiffre1g
                Else
                    t3.chiffre3.Text = chiffre1g
                    t3.chiffre4.Text = chiffre3d
                End If
                t3.signe2.Text = "x"
            ElseIf operation = 4 Then
                If chiffre3d > chiffre1g Then
                    t3.chiffre3.Text = chiffre3d
                    t3.chiffre4.Text = chiffre1g
                Else
                    t3.chiffre3.Text = chiffre1g
                    t3.chiffre4.Text = chiffre3d
                End If
                t3.signe2.Text = ":"
            End If
        End If
        ' Pair 3 is governed by trh3, which was reset at the start of the handler.
        If trh3 = 1 Then
            If operation = 1 Then
                t3.chiffre5.Text = chiffre4h
                t3.chiffre6.Text = chiffre1b
                t3.signe3.Text = "+"
            ElseIf operation = 2 Then
                If chiffre4h > chiffre1b Then
                    t3.chiffre5.Text = chiffre4h
                    t3.chiffre6.Text = chiffre1b
                Else
                    t3.chiffre5.Text = chiffre1b
                    t3.chiffre6.Text = chiffre4h
                End If
                t3.signe3.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    t3.chiffre5.Text = chiffre4h
                    t3.chiffre6.Text = chiffre1b
                Else
                    t3.chiffre5.Text = chiffre1b
                    t3.chiffre6.Text = chiffre4h
                End If
                t3.signe3.Text = "x"
            ElseIf operation = 4 Then
                If chiffre4h > chiffre1b Then
                    t3.chiffre5.Text = chiffre4h
                    t3.chiffre6.Text = chiffre1b
                Else
                    t3.chiffre5.Text = chiffre1b
                    t3.chiffre6.Text = chiffre4h
                End If
                t3.signe3.Text = ":"
            End If
        End If
        ' The same blanking rules apply to form t3 for each pair without a neighbour.
        If trd3 = 0 Then
            t3.chiffre3.Text = "/"
            t3.chiffre4.Text = "/"
            t3.resultat2.Text = "/"
            t3.resultat2.Enabled = False
        End If
        If trh3 = 0 Then
            t3.chiffre5.Text = "/"
            t3.chiffre6.Text = "/"
            t3.resultat3.Text = "/"
            t3.resultat3.Enabled = False
        End If
        If trd3 = 0 And trh3 = 0 Then
            t3.total.Text = "/"
            t3.total.Enabled = False
        End If
        ' The multiplier labels follow the same rule as the other modes.
        If chiffremultiple = 1 Then
            t3.m1.Text = nombrechiffre & " " & "x"
            t3.m2.Text = nombrechiffre & " " & "x"
            If trd3 = 1 Then
                t3.m3.Text = nombrechiffre & " " & "x"
                t3.m4.Text = nombrechiffre & " " & "x"
            End If
            If trh3 = 1 Then
                t3.m5.Text = nombrechiffre & " " & "x"
                t3.m6.Text = nombrechiffre & " " & "x"
            End If
        End If
    End If
End If
' Exactly one successful placement per release adds one to the placed-tile counter shown in
' compteur.
If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
    compteurtriangle = compteurtriangle + 1
    compteur.Text = compteurtriangle
End If
' If no mode snapped, including a release far from every anchor, the tile returns to its twin's
' position.
If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
    triangle39_1.Top = triangle39_2.Top
    triangle39_1.Left = triangle39_2.Left
End If
End Sub
End Class
