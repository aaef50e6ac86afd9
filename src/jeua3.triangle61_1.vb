' Handles a mouse release on the triangle61_1 tile in Panel1. The handler tries to snap the tile
' next to a placed even-numbered tile whose colour code it accepts, checks any placed tiles that
' would then touch it, and rejects drops that land on a placed odd-numbered tile. There are three
' attempts, tried in a fixed order: 30 px right of a placed tile, 30 px left of one, then 53 px
' above one. Each later attempt runs only if the earlier ones did not attach. An accepted
' placement opens a new calculseul form with one arithmetic exercise per touching tile and
' increments the placement counter. A rejected drop moves the tile back to where triangle61_2
' sits. The handler sets couleur1 or chiffre before calling couleur_triangle or chiffrage, which
' take no arguments, and reads couleur, chiffred, chiffreg or chiffreh right after the call.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every Exit Sub below ends the drop before the counter update at the end, so a rejected drop
    ''' never increments compteurtriangle. The right-click path returns before the step flags are
    ''' reset, so their values from the previous drop stay in place.
    ''' </summary>
    Private Sub triangle61_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_1.MouseUpEvent
        ' A right click swaps this tile for triangle61_2 and brings that one to the front. The drop
        ' checks below do not run for triangle61_1.
        If e.button = vbRightButton Then
            triangle61_1.Visible = False
            triangle61_2.Visible = True
            triangle61_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any other button that is not the right one
        ' still runs all the placement checks below.
        If e.button = vbLeftButton Then _mouseDown = False
        ' All nine step flags are cleared on each drop, so a flag left from an earlier drop cannot
        ' make a later block act on an edge that did not match. The digit in each flag name is the
        ' attempt number: 1 is the right-hand snap, 2 the left-hand snap and 3 the snap above.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three numbers this tile contributes to exercises. chiffre1g is paired with
        ' a tile found 30 px to its left, chiffre1d with one 30 px to its right, and chiffre1b
        ' with one 53 px below it.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 5
        ' First attempt: try every even-numbered tile name (suffix _2, _4, _6) for rows 1 to 61.
        ' Each of the 183 names is matched by walking the whole of Panel1.Controls, so the cost
        ' grows with the number of controls on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The handler disables a tile when it snaps it, so Enabled = False marks a
                        ' placed tile. The Top test keeps out tiles whose Top is at or below
                        ' socle1.Top minus one tile height. The neighbour checks further down have
                        ' no such Top limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the whole suffix, because no suffix is longer than 12 characters.
                            ' For example, triangle12_4 gives coul12_4d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap point is 30 px right of the candidate at the same Top, and
                            ' both offsets must lie in -10..10 inclusive. Example: a candidate at
                            ' Left 200, Top 100 has its snap point at (230, 100). A drop at Left
                            ' 236, Top 95 gives offsets 6 and -5, so the tile snaps.
                            If triangle61_1.Top - ctrl.Top <= 10 And triangle61_1.Top - ctrl.Top >= -10 And triangle61_1.Left - (ctrl.Left + 30) <= 10 And triangle61_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side, any colour code from 1 to 4 is accepted. Any other
                                ' value sends the tile back to triangle61_2's position and ends
                                ' the drop before later candidates are tried.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The number read back from chiffred is kept in chiffre2d,
                                    ' which becomes the neighbour operand of the first exercise
                                    ' row.
                                    chiffre2d = chiffred
                                    ' The tile is set exactly on the candidate's snap point, so
                                    ' the neighbour checks below can compare positions with plain
                                    ' equality. The scan continues after this. A later candidate
                                    ' whose snap point is also within 10 px of the new position
                                    ' would move the tile again and overwrite chiffre2d.
                                    triangle61_1.Top = ctrl.Top
                                    triangle61_1.Left = ctrl.Left + 30
                                    triangle61_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This rejection does not touch Enabled, unlike the neighbour
                                    ' rejections below, which re-enable the tile they had disabled
                                    ' on snapping.
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-hand snap, look for a placed even-numbered tile exactly 30 px further
        ' right at the same Top. If one is there, its g colour must be 3 or 4, and its number
        ' becomes the second exercise row. If none is there, trd1 stays 0 and that row is blanked
        ' later.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only matches a neighbour whose coordinates line
                                ' up with the snapped position. A tile off by even one pixel is
                                ' treated as not touching and is neither checked nor used.
                                If triangle61_1.Left + 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        triangle61_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Same check for a placed even-numbered tile exactly 53 px below at the same Left. Its h
        ' colour must be 2 or 4, and its number, kept in chiffre4h, pairs with chiffre1b in the
        ' third exercise row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle61_1.Top + 53 = ctrl3.Top And triangle61_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        triangle61_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: if the tile now sits exactly on a placed odd-numbered tile (suffix _1,
        ' _3, _5), the drop is undone. This runs even when the first attempt did not attach, and
        ' then it tests the raw drop position. triangle61_1 is itself one of these names, hence
        ' the name exclusion.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                triangle61_1.Enabled = True
                                triangle61_1.Top = triangle61_2.Top
                                triangle61_1.Left = triangle61_2.Left
                                triangle61_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise form is built only when the first attempt attached. Each drop creates a new
        ' calculseul instance, and Show is called before the labels are filled, so the values are
        ' written into a window that is already visible.
        If trg1 = 1 Then
            Dim calculseul3 As New calculseul
            calculseul3.Show()
            ' operation picks the operator for each row. Value 1 gives "+" with the neighbour's
            ' number first. Values 2 ("-") and 4 (":") put chiffre2d first only when it compares
            ' greater than chiffre1g, otherwise the tile's own number comes first. Value 3 ("x")
            ' picks the order at random. Example: chiffre2d = 3 with operation 2 shows 3 - 1. Any
            ' other operation value leaves the row's labels as the form set them.
            If operation = 1 Then
                calculseul3.chiffre1.Text = chiffre2d
                calculseul3.chiffre2.Text = chiffre1g
                calculseul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is either 1 or 2. For
                ' example, Rnd = 0.73 gives Int(2.46) = 2, which puts chiffre1g first. Randomize
                ' reseeds the generator before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this tile's chiffre1d, using the same ordering rules as
            ' the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul3.chiffre3.Text = chiffre3g
                    calculseul3.chiffre4.Text = chiffre1d
                    calculseul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when a tile below matched. It pairs chiffre4h with
            ' chiffre1b under the same rules.
            If trh1 = 1 Then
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
            ' A row with no touching neighbour shows "/" in both operands and in its answer box,
            ' and the answer box is disabled. When both extra rows are empty, the total box is
            ' blanked and disabled as well.
            If trd1 = 0 Then
                calculseul3.chiffre3.Text = "/"
                calculseul3.chiffre4.Text = "/"
                calculseul3.resultat2.Text = "/"
                calculseul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul3.chiffre5.Text = "/"
                calculseul3.chiffre6.Text = "/"
                calculseul3.resultat3.Text = "/"
                calculseul3.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculseul3.total.Text = "/"
                calculseul3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". For example, nombrechiffre = 10 gives "10 x". Labels m3 to m6 are
            ' left as they were for rows that had no neighbour.
            If chiffremultiple = 1 Then
                calculseul3.m1.Text = nombrechiffre & " x"
                calculseul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul3.m3.Text = nombrechiffre & " x"
                    calculseul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul3.m5.Text = nombrechiffre & " x"
                    calculseul3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        '************************GAUCHE*****************************

        If trg1 = 0 Then
            ' Second attempt, reached only when the first did not attach. The snap point is 30 px
            ' left of a placed even-numbered tile above the socle limit, and that tile's g colour
            ' must be 3 or 4. On success gauche is set to 1, and this handler never clears it.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 200, Top 100 gives the snap point
                                ' (170, 100). A drop at Left 162, Top 108 gives offsets -8 and 8,
                                ' so the tile moves to (170, 100).
                                If triangle61_1.Top - ctrl.Top <= 10 And triangle61_1.Top - ctrl.Top >= -10 And triangle61_1.Left - (ctrl.Left - 30) <= 10 And triangle61_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the number of the tile on the right. It
                                        ' pairs with chiffre1d in row one.
                                        chiffre2g = chiffreg
                                        triangle61_1.Top = ctrl.Top
                                        triangle61_1.Left = ctrl.Left - 30
                                        triangle61_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour check on the far side: a placed even-numbered tile exactly 30 px further
            ' left. Its d colour may be any of 1 to 4. Its number goes to chiffre3d and pairs with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_1.Left - 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first attempt, a rejected neighbour undoes
                                            ' the snap by restoring triangle61_2's position and
                                            ' re-enabling the tile.
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Tile exactly 53 px below with h colour 2 or 4. Its number lands in chiffre4h, the
            ' same variable the other attempts use for their third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle61_1.Top + 53 = ctrl3.Top And triangle61_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated against the position the second attempt may have set.
            ' If it finds a placed odd-numbered tile there, the drop ends before any form is
            ' created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                    triangle61_1.Enabled = True
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    triangle61_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Same form layout as the first attempt. Row one pairs chiffre2g with chiffre1d, row
            ' two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b.
            ' The blanking and multiplier rules are the same.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With operation 2 or 4, the value that compares greater comes first. On a
                    ' tie, chiffre1d comes first, which shows the same value either way.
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
        ' Third attempt, reached only when neither side snap happened. The tile snaps 53 px above
        ' a placed even-numbered tile whose h colour is 2 or 4, and that tile's number pairs with
        ' chiffre1b.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression groups as (Top - ctrl.Top) + 53, which is 0
                                ' exactly at the snap point ctrl.Top - 53. Example: a candidate at
                                ' Top 300 and a drop at Top 250 give -50 + 53 = 3, which is in
                                ' range, so the tile moves to Top 247 at the candidate's Left.
                                If triangle61_1.Top - ctrl.Top + 53 <= 10 And triangle61_1.Top - ctrl.Top + 53 >= -10 And triangle61_1.Left - ctrl.Left <= 10 And triangle61_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle61_1.Top = ctrl.Top - 53
                                        triangle61_1.Left = ctrl.Left
                                        triangle61_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping above, look for a placed even-numbered tile exactly 30 px to the left
            ' with any d colour from 1 to 4. Its number goes to chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_1.Left - 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then look for one exactly 30 px to the right with g colour 3 or 4. A match stores
            ' chiffre3g and also sets trd3, and any other colour rejects the drop.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_1.Left + 30 = ctrl3.Left And triangle61_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is run once more for the position set by the third attempt, with
            ' the same undo on a hit.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                    triangle61_1.Enabled = True
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    triangle61_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Third attempt's form. Row one pairs chiffre2h with chiffre1b, and row two pairs
            ' chiffre3d with chiffre1g. Row three is filled only when trh3 is 1, which this
            ' handler leaves at the 0 it was reset to.
            If trg3 = 1 Then
                Dim calculseul33 As New calculseul
                calculseul33.Show()
                If operation = 1 Then
                    calculseul33.chiffre1.Text = chiffre2h
                    calculseul33.chiffre2.Text = chiffre1b
                    calculseul33.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul33.chiffre1.Text = chiffre2h
                        calculseul33.chiffre2.Text = chiffre1b
                    Else
                        calculseul33.chiffre1.Text = chiffre1b
                        calculseul33.chiffre2.Text = chiffre2h
                    End If
                    calculseul33.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul33.chiffre1.Text = chiffre2h
                        calculseul33.chiffre2.Text = chiffre1b
                    Else
                        calculseul33.chiffre1.Text = chiffre1b
                        calculseul33.chiffre2.Text = chiffre2h
                    End If
                    calculseul33.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul33.chiffre1.Text = chiffre2h
                        calculseul33.chiffre2.Text = chiffre1b
                    Else
                        calculseul33.chiffre1.Text = chiffre1b
                        calculseul33.chiffre2.Text = chiffre2h
                    End If
                    calculseul33.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul33.chiffre3.Text = chiffre3d
                        calculseul33.chiffre4.Text = chiffre1g
                        calculseul33.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If
                        calculseul33.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If
                        calculseul33.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If
                        calculseul33.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul33.chiffre5.Text = chiffre4h
                        calculseul33.chiffre6.Text = chiffre1b
                        calculseul33.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul33.chiffre5.Text = chiffre4h
                            calculseul33.chiffre6.Text = chiffre1b
                        Else
                            calculseul33.chiffre5.Text = chiffre1b
                            calculseul33.chiffre6.Text = chiffre4h
                        End If
                        calculseul33.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul33.chiffre5.Text = chiffre4h
                            calculseul33.chiffre6.Text = chiffre1b
                        Else
                            calculseul33.chiffre5.Text = chiffre1b
                            calculseul33.chiffre6.Text = chiffre4h
                        End If
                        calculseul33.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul33.chiffre5.Text = chiffre4h
                            calculseul33.chiffre6.Text = chiffre1b
                        Else
                            calculseul33.chiffre5.Text = chiffre1b
                            calculseul33.chiffre6.Text = chiffre4h
                        End If
                        calculseul33.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get "/" and a disabled answer box. When both are empty,
                ' the total is disabled too, as in the other attempts.
                If trd3 = 0 Then
                    calculseul33.chiffre3.Text = "/"
                    calculseul33.chiffre4.Text = "/"
                    calculseul33.resultat2.Text = "/"
                    calculseul33.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul33.chiffre5.Text = "/"
                    calculseul33.chiffre6.Text = "/"
                    calculseul33.resultat3.Text = "/"
                    calculseul33.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul33.total.Text = "/"
                    calculseul33.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul33.m1.Text = nombrechiffre & " x"
                    calculseul33.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul33.m3.Text = nombrechiffre & " x"
                        calculseul33.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul33.m5.Text = nombrechiffre & " x"
                        calculseul33.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any successful attempt counts as one placed tile, and the running count is written into
        ' compteur as text. Drops that ended through Exit Sub never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt attached, the tile returns to triangle61_2's position. Its Enabled state
        ' is left unchanged, because no snap disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_1.Top = triangle61_2.Top
            triangle61_1.Left = triangle61_2.Left
        End If
    End Sub
End Class
