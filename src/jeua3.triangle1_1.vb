' Handles the release of the draggable triangle piece triangle1_1 on Panel1. A right release swaps
' it for triangle1_2. Any other release tries to attach it to an already placed piece, which this
' code treats as any disabled control named triangleN_2, triangleN_4 or triangleN_6. It tries the
' piece to the left first, then the piece to the right, then the piece below. Each edge is checked
' through the shared fields couleur1/couleur (via couleur_triangle) and
' chiffre/chiffreg/chiffred/chiffreh (via chiffrage), and the key field must be set before each
' call. On success a calculseul form opens with up to three operand pairs built from the touching
' edge values; on a mismatch the piece goes back to triangle1_2's position.
Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Math

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

#Region "Rotation des Triangles"
    ''' <summary>
    ''' Runs three placement attempts in order: beside a piece on its left, beside a piece on its
    ''' right, then above a piece. A later attempt runs only if no earlier one found an anchor, so
    ''' at most one of trg1, trg2 and trg3 ends up as 1. Each attempt checks the other neighbours at
    ''' exact offsets, rejects a cell already held by an odd-numbered piece, and then fills a
    ''' calculseul form.
    ''' </summary>
    Private Sub triangle1_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_1.MouseUpEvent
        ' A new calculseul form is created and shown only when an attempt finds an anchor. A
        ' rejected drop exits before any form appears.
        Dim cal As calculseul


        ' A right click swaps this piece for its rotated twin triangle1_2. BringToFront keeps the
        ' twin drawn above overlapping controls. The rest of the handler does not run after a right
        ' release.
        If e.button = 2 Then triangle1_1.Visible = False : triangle1_2.Visible = True : triangle1_2.BringToFront() : Exit Sub
        ' Only a left release clears _mouseDown. Any button other than 2 still goes through all
        ' the placement checks below.
        If e.button = 1 Then _mouseDown = False
        ' These flags are reset on every release. trgN records that attempt N found its anchor,
        ' trdN that a side neighbour matched, and trhN that a neighbour below matched. Values left
        ' over from an earlier drop would otherwise fill rows of the form.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are this piece's edge values. chiffre1g is paired with a piece on its left,
        ' chiffre1d with a piece on its right, and chiffre1b with a piece below it.
        chiffre1g = 5 : chiffre1d = 6 : chiffre1b = 3
        '-------------------------------------------------------------------------------------------------------
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each generated name is found by scanning every control in Panel1, so a name with
                ' no matching control is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The anchor must already be placed (disabled), and its Top must lie more
                        ' than one piece height above socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 skips the 8 letters of "triangle" and
                            ' keeps the rest. For example, "triangle12_4" gives "12_4", so the key
                            ' is "coul12_4d". A length of 12 covers every name up to
                            ' "triangle61_6".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be set before this call, because the next test reads
                            ' couleur.
                            couleur_triangle()
                            ' The drop is accepted within ±10 px of the cell just right of the
                            ' anchor (ctrl.Left + 30, same Top). Example: anchor at Left 100, Top
                            ' 200 and drop at Left 137, Top 195 gives 137 − 130 = 7 and 195 − 200
                            ' = −5, so it matches and the piece snaps to Left 130, Top 200.
                            If triangle1_1.Top - ctrl.Top <= 10 And triangle1_1.Top - ctrl.Top >= -10 And triangle1_1.Left - (ctrl.Left + 30) <= 10 And triangle1_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 allow a piece on this side of the
                                ' anchor. Any other code makes a nearby drop fail.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is the key for chiffrage. After the call, the
                                    ' anchor's value for this edge is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact cell. The neighbour checks that
                                    ' follow use exact equality (Left ± 30, Top + 53) and would
                                    ' miss by a few pixels without this snap.
                                    triangle1_1.Top = ctrl.Top
                                    triangle1_1.Left = ctrl.Left + 30
                                    ' Within this handler, a disabled control counts as placed.
                                    ' Disabling the piece here marks it as placed.
                                    triangle1_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The drop was near the anchor but the colour did not fit. The
                                    ' piece goes back to triangle1_2's position and nothing else
                                    ' runs, so no form opens and the counter does not change.
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the anchor on the left, look for an exact neighbour 30 px to the right on the same
        ' row.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's key ends in "g" because its edge touches this
                                ' piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses exact equality with no tolerance; it works because the
                                ' piece was snapped onto the grid just before.
                                If triangle1_1.Left + 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                    ' Colour codes 2 or 4 are accepted for this edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired later with chiffre1d in the second
                                        ' row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the piece must be re-enabled, since the
                                        ' anchor match disabled it, before it goes back to
                                        ' triangle1_2's position.
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        triangle1_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Look for a neighbour exactly 53 px lower in the same column; its "h" edge touches this
        ' piece's bottom.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle1_1.Top + 53 = ctrl3.Top And triangle1_1.Left = ctrl3.Left Then
                                    ' Colour codes 1 or 4 are accepted for the lower edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is paired later with chiffre1b in the third
                                        ' row of the form.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        triangle1_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check: if a placed piece with an odd suffix (1, 3, 5) already sits at exactly
        ' this Top and Left, the drop is undone. The check excludes triangle1_1 itself by name,
        ' and it runs even when no anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And ctrl4.Name <> "triangle1_1" Then
                                ' The piece is re-enabled and moved back to triangle1_2's
                                ' position. Exiting here also skips the form and the counter.
                                triangle1_1.Enabled = True
                                triangle1_1.Top = triangle1_2.Top
                                triangle1_1.Left = triangle1_2.Left
                                triangle1_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Fills the calculseul form for the left-anchor case. Row 1 always pairs the anchor's
        ' value with this piece's chiffre1g.
        If trg1 = 1 Then
            cal = New calculseul
            cal.Show()
            ' operation selects the sign. For operation 1 (addition), the anchor's value comes
            ' first.
            If operation = 1 Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d 8 and chiffre1g
                ' 5 give "8 - 5"; with 4 and 5 the order flips to "5 - 4".
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(Rnd() * 2 + 1) is 1 or 2. Example: 0.73
                ' gives 2.46, which becomes 2, so the operand order of the product is random.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division (shown as ":") the larger value goes first. Example: 3 and 6 give
                ' "6 : 3".
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If
            ' The second row is filled only if a matching neighbour was found on the right. It
            ' pairs chiffre3g with chiffre1d, using the same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only if a matching neighbour was found below. It pairs
            ' chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    cal.chiffre5.Text = chiffre4h
                    cal.chiffre6.Text = chiffre1b
                    cal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its result box, and the
            ' result box is disabled so it cannot be answered.
            If trd1 = 0 Then cal.chiffre3.Text = "/" : cal.chiffre4.Text = "/" : cal.resultat2.Text = "/" : cal.resultat2.Enabled = False
            If trh1 = 0 Then cal.chiffre5.Text = "/" : cal.chiffre6.Text = "/" : cal.resultat3.Text = "/" : cal.resultat3.Enabled = False
            ' When only the first row exists, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then cal.total.Text = "/" : cal.total.Enabled = False
            ' When chiffremultiple is 1, each operand of every filled row gets a label with
            ' nombrechiffre followed by " x".
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " x" : cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " x" : cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " x" : cal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '-------------------------------------------------------------------------------------------------------
        If trg1 = 0 Then
            ' Second attempt, run only when no left anchor was found: look for a placed anchor on
            ' the right. The candidate cell is ctrl.Left − 30, and the same height limit above
            ' socle1 applies.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is ±10 px around the cell 30 px left of the anchor,
                                ' on the same Top.
                                If triangle1_1.Top - ctrl.Top <= 10 And triangle1_1.Top - ctrl.Top >= -10 And triangle1_1.Left - (ctrl.Left - 30) <= 10 And triangle1_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' This piece meets the anchor's "g" edge, so colour codes 2 or
                                    ' 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with this piece's chiffre1d in row
                                        ' 1.
                                        chiffre2g = chiffreg
                                        triangle1_1.Top = ctrl.Top
                                        triangle1_1.Left = ctrl.Left - 30
                                        triangle1_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt; it is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for an exact neighbour 30 px to the left; its "d" edge touches this piece's
            ' left side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_1.Left - 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                        ' Colour codes 3 or 4 are accepted for a neighbour's right
                                        ' edge.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check below is identical to the first attempt's: exact offset Top + 53, "h" key,
            ' codes 1 or 4, result in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle1_1.Top + 53 = ctrl3.Top And triangle1_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same occupancy check on odd-suffix pieces. If the cell is already held,
            ' the anchor match is undone before any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And ctrl4.Name <> "triangle1_1" Then
                                    triangle1_1.Enabled = True
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    triangle1_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Fills the form for the right-anchor case. Row 1 pairs the anchor's chiffre2g with
            ' chiffre1d.
            If trg2 = 1 Then
                cal = New calculseul
                cal.Show()
                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2g
                    cal.chiffre2.Text = chiffre1d
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger value goes first, as in the first attempt, so the
                    ' row never reads smaller minus larger.
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs chiffre4h from the piece below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and disabled. The total is disabled only if
                ' both extra rows are missing.
                If trd2 = 0 Then cal.chiffre3.Text = "/" : cal.chiffre4.Text = "/" : cal.resultat2.Text = "/" : cal.resultat2.Enabled = False
                If trh2 = 0 Then cal.chiffre5.Text = "/" : cal.chiffre6.Text = "/" : cal.resultat3.Text = "/" : cal.resultat3.Enabled = False
                If trd2 = 0 And trh2 = 0 Then cal.total.Text = "/" : cal.total.Enabled = False
                ' The nombrechiffre labels are added only for rows that hold operands.
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x" : cal.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cal.m3.Text = nombrechiffre & " x" : cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal.m5.Text = nombrechiffre & " x" : cal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '-------------------------------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, run only when neither side anchor matched: look for a placed anchor
            ' directly below, so that this piece sits 53 px above it.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: anchor at Top 300, Left 90 and drop at Top 251, Left 95
                                ' gives 251 − 300 + 53 = 4 and 95 − 90 = 5. Both are within ±10,
                                ' so the piece snaps to Top 247, Left 90.
                                If triangle1_1.Top - ctrl.Top + 53 <= 10 And triangle1_1.Top - ctrl.Top + 53 >= -10 And triangle1_1.Left - ctrl.Left <= 10 And triangle1_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "h" edge is checked here, with codes 1 or 4
                                    ' accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with this piece's chiffre1b in row
                                        ' 1.
                                        chiffre2h = chiffreh
                                        triangle1_1.Top = ctrl.Top - 53
                                        triangle1_1.Left = ctrl.Left
                                        triangle1_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for an exact neighbour on the left, 30 px away, through its "d" edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_1.Left - 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Look for an exact neighbour on the right, 30 px away, through its "g" edge. A match
            ' here stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle1_1.Left + 30 = ctrl3.Left And triangle1_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same occupancy check, run again after the third attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And ctrl4.Name <> "triangle1_1" Then
                                    triangle1_1.Enabled = True
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    triangle1_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Fills the form for the lower-anchor case. Row 1 pairs chiffre2h with chiffre1b.
            If trg3 = 1 Then
                cal = New calculseul
                cal.Show()
                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2h
                    cal.chiffre2.Text = chiffre1b
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = ":"
                End If
                ' Row 2 is filled when trd3 is 1, using chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled from chiffre4h and chiffre1b only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matching neighbour are blanked with "/", as in the other
                ' attempts.
                If trd3 = 0 Then cal.chiffre3.Text = "/" : cal.chiffre4.Text = "/" : cal.resultat2.Text = "/" : cal.resultat2.Enabled = False
                If trh3 = 0 Then cal.chiffre5.Text = "/" : cal.chiffre6.Text = "/" : cal.resultat3.Text = "/" : cal.resultat3.Enabled = False
                If trd3 = 0 And trh3 = 0 Then cal.total.Text = "/" : cal.total.Enabled = False
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x" : cal.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cal.m3.Text = nombrechiffre & " x" : cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal.m5.Text = nombrechiffre & " x" : cal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '-------------------------------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt found an anchor, so the piece returns to triangle1_2's position and stays
            ' enabled.
            triangle1_1.Top = triangle1_2.Top
            triangle1_1.Left = triangle1_2.Left
        End If
        ' A successful placement increments compteurtriangle and shows the new count in compteur.
        ' Rejected drops exit earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        '-------------------------------------------------------------------------------------------------------

    End Sub
#End Region
End Class
