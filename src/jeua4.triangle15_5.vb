' Handles a mouse release on the triangle15_5 tile of the jeua4 form. It tries to snap the tile
' against a tile already placed in Panel1, checks the colour rules against neighbouring tiles, and
' opens a calculseul window with one to three arithmetic rows built from the matched numbers. Up
' to three placement branches run in order: an anchor on the tile's left, then an anchor on its
' right, then an anchor below it. The first branch that snaps the tile stops the later ones. Each
' branch works with couleur_triangle and chiffrage through shared fields: it sets couleur1 or
' chiffre, calls the helper, then reads couleur or chiffred, chiffreg or chiffreh. A rejected drop
' puts the tile back at triangle15_2's position, and a completed one increments compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Each placement branch follows the same order: find and snap to an anchor, check the two
    ''' other neighbours, reject an overlap with an odd-suffixed tile, then fill the calculseul
    ''' window. A rejection at any step exits at once, so no later step runs and nothing is counted.
    ''' </summary>
    Private Sub triangle15_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_5.MouseUpEvent
        ' A right-button release hides this tile and shows triangle15_6 in front of it. The snap
        ' logic below does not run for triangle15_5 afterwards.
        If e.button = 2 Then
            triangle15_5.Visible = False
            triangle15_6.Visible = True
            triangle15_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any button other than 2 still
        ' goes through the snapping below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags record which anchor matched (trg1 to trg3) and which extra neighbours each
        ' branch found. They are fields, so they are cleared on every release before any scan
        ' runs; otherwise a previous drop's matches would carry into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers carried by this tile: 5 for its g entry, 4 for d and 4 for b. Each
        ' arithmetic row pairs a neighbour's number with one of these, for example an anchor's d
        ' number with chiffre1g.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 4
        ' First branch: look for a placed anchor such that this tile sits 30 px to its right. The
        ' loops build 61 x 3 = 183 names with the suffixes _2, _4 and _6 and compare each one with
        ' every control in Panel1. Odd-suffixed tiles, including triangle15_5 itself, can
        ' therefore never be an anchor here.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a tile as already placed. The Top test keeps only
                        ' tiles whose top edge is more than one triangle1_1 height above socle1.
                        ' With socle1.Top = 400 and a height of 50, a tile at Top 349 qualifies
                        ' and one at 350 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle15_2" yields "15_2" and couleur1 becomes "coul15_2d". The
                            ' length of 12 is more than any suffix needs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1, and the test below reads
                            ' couleur. It is called for every placed candidate, including those
                            ' outside the snap window.
                            Call couleur_triangle()
                            ' The snap window is ±10 px on both axes around the point 30 px right
                            ' of the anchor. Example: anchor at Top 100, Left 200, tile released
                            ' at Top 105, Left 222. Then 105 - 100 = 5 and 222 - 230 = -8, both
                            ' inside, so the tile is pulled to Top 100, Left 230.
                            If triangle15_5.Top - ctrl.Top <= 10 And triangle15_5.Top - ctrl.Top >= -10 And triangle15_5.Left - (ctrl.Left + 30) <= 10 And triangle15_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The join is allowed only when the anchor's d entry has colour
                                ' value 3 or 4; any other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the control name in chiffre. Its result
                                    ' is read from chiffred into chiffre2d, which becomes the
                                    ' neighbour operand of row 1 in the calculseul window.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle15_5.Top = ctrl.Top
                                    triangle15_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so it now passes the
                                    ' Enabled = False filter that these scans use. The
                                    ' neighbour-rejection paths further down set Enabled back to
                                    ' True.
                                    triangle15_5.Enabled = False
                                    ' trg1 = 1 lets the two neighbour scans run and prevents the
                                    ' second and third branches from being tried.
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the tile returns to triangle15_2's position
                                    ' and the handler ends without opening a window or counting.
                                    ' Enabled is left alone because this anchor has not disabled
                                    ' the tile.
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With an anchor accepted, look for a second placed tile exactly 30 px further right on
        ' the same row. Its g colour must be 2 or 4, and its number becomes chiffre3g for row 2.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, there is no socle1 height filter here.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' There is no tolerance: with the tile at Top 100, Left 230, only
                                ' a tile at exactly Top 100, Left 260 counts.
                                If triangle15_5.Left + 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the whole
                                        ' placement. The tile goes back to triangle15_2's
                                        ' position, and Enabled = True clears the placed mark set
                                        ' when it snapped.
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        triangle15_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check: a placed tile at the same Left and exactly 53 px lower. For a tile at Top
        ' 100, Left 230, it must be at Top 153, Left 230. Its h colour must be 1 or 4, and its
        ' number goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle15_5.Top + 53 = ctrl3.Top And triangle15_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        triangle15_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against placed tiles with the odd suffixes _1, _3 and _5 (183 names).
        ' triangle15_5 is in that set, so its own name is excluded. If another placed odd tile has
        ' exactly the same Top and Left, the drop is undone and no window opens. This check runs
        ' even when no anchor matched, and then tests the release position as it is.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then
                                triangle15_5.Enabled = True
                                triangle15_5.Top = triangle15_2.Top
                                triangle15_5.Left = triangle15_2.Left
                                triangle15_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' One calculseul window is created per completed drop in this branch. Row 1 uses
            ' chiffre2d with chiffre1g, and rows 2 and 3 are filled only when trd1 or trh1 is set.
            Dim calculdroit As New calculseul
            ' The window is shown before its fields are set, and the texts assigned below change
            ' it after it appears. Numbers are assigned directly to the Text properties.
            calculdroit.Show()
            ' operation selects the sign used on every row: "+" for 1, "-" for 2, "x" for 3 and
            ' ":" for 4. With chiffre2d = 3, row 1 reads 3 + 5.
            If operation = 1 Then
                calculdroit.chiffre1.Text = chiffre2d
                calculdroit.chiffre2.Text = chiffre1g
                calculdroit.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first. For example,
                ' chiffre2d = 3 against chiffre1g = 5 shows 5 - 3. On a tie, chiffre1g comes
                ' first.
                If chiffre2d > chiffre1g Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If
                calculdroit.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2: 1 puts the neighbour's number first and 2 puts this
                ' tile's number first. Randomize reseeds the generator before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If
                calculdroit.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction. For example, 8
                ' against 4 shows 8 : 4.
                If chiffre2d > chiffre1g Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If
                calculdroit.signe1.Text = ":"
            End If
            ' Row 2 pairs the second neighbour's chiffre3g with this tile's chiffre1d, using the
            ' same ordering rules for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculdroit.chiffre3.Text = chiffre3g
                    calculdroit.chiffre4.Text = chiffre1d
                    calculdroit.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If
                    calculdroit.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If
                    calculdroit.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If
                    calculdroit.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculdroit.chiffre5.Text = chiffre4h
                    calculdroit.chiffre6.Text = chiffre1b
                    calculdroit.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculdroit.chiffre5.Text = chiffre4h
                        calculdroit.chiffre6.Text = chiffre1b
                    Else
                        calculdroit.chiffre5.Text = chiffre1b
                        calculdroit.chiffre6.Text = chiffre4h
                    End If
                    calculdroit.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculdroit.chiffre5.Text = chiffre4h
                        calculdroit.chiffre6.Text = chiffre1b
                    Else
                        calculdroit.chiffre5.Text = chiffre1b
                        calculdroit.chiffre6.Text = chiffre4h
                    End If
                    calculdroit.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculdroit.chiffre5.Text = chiffre4h
                        calculdroit.chiffre6.Text = chiffre1b
                    Else
                        calculdroit.chiffre5.Text = chiffre1b
                        calculdroit.chiffre6.Text = chiffre4h
                    End If
                    calculdroit.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour has both operands set to "/" and its answer box set to "/"
            ' and disabled, so only rows with a real neighbour accept input.
            If trd1 = 0 Then
                calculdroit.chiffre3.Text = "/"
                calculdroit.chiffre4.Text = "/"
                calculdroit.resultat2.Text = "/"
                calculdroit.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculdroit.chiffre5.Text = "/"
                calculdroit.chiffre6.Text = "/"
                calculdroit.resultat3.Text = "/"
                calculdroit.resultat3.Enabled = False
            End If
            ' When only row 1 is present, the total box is also set to "/" and disabled. It stays
            ' enabled whenever at least one extra row exists.
            If trd1 = 0 And trh1 = 0 Then
                calculdroit.total.Text = "/"
                calculdroit.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each present row gets nombrechiffre followed by " x" in
            ' its two m labels: m1 and m2 for row 1, m3 and m4 for row 2, m5 and m6 for row 3.
            If chiffremultiple = 1 Then
                calculdroit.m1.Text = nombrechiffre & " x"
                calculdroit.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculdroit.m3.Text = nombrechiffre & " x"
                    calculdroit.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculdroit.m5.Text = nombrechiffre & " x"
                    calculdroit.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second branch, tried only when the first found no anchor. The tile is snapped 30 px to
        ' the left of an anchor, using the anchor's g colour (2 or 4) and its g number. The
        ' structure mirrors the first branch with the sides swapped.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The window is ±10 px around ctrl.Left - 30. Example: anchor at
                                ' Top 100, Left 200, tile released at Top 96, Left 175. Then 175 -
                                ' 170 = 5 and 96 - 100 = -4, so the tile snaps to Top 100, Left
                                ' 170.
                                If triangle15_5.Top - ctrl.Top <= 10 And triangle15_5.Top - ctrl.Top >= -10 And triangle15_5.Left - (ctrl.Left - 30) <= 10 And triangle15_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_5.Top = ctrl.Top
                                        triangle15_5.Left = ctrl.Left - 30
                                        triangle15_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The next neighbour must sit exactly 30 px further left on the same row with d colour
            ' 3 or 4. Its number becomes chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle15_5.Left - 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first branch, a wrong colour here resets
                                            ' the position and clears the placed mark.
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour check as in the first branch, now recording trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle15_5.Top + 53 = ctrl3.Top And triangle15_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check on odd-suffixed tiles. It runs whether or not this branch snapped
            ' the tile.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then
                                    triangle15_5.Enabled = True
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    triangle15_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                ' Rows for this branch pair chiffre2g with chiffre1d, chiffre3d with chiffre1g,
                ' and chiffre4h with chiffre1b, with the same ordering for each operation as the
                ' first window. With operation 2 and chiffre2g = 7, row 1 shows 7 - 4.
                Dim calculdroit2 As New calculseul
                calculdroit2.Show()
                If operation = 1 Then
                    calculdroit2.chiffre1.Text = chiffre2g
                    calculdroit2.chiffre2.Text = chiffre1d
                    calculdroit2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculdroit2.chiffre1.Text = chiffre2g
                        calculdroit2.chiffre2.Text = chiffre1d
                    Else
                        calculdroit2.chiffre1.Text = chiffre1d
                        calculdroit2.chiffre2.Text = chiffre2g
                    End If
                    calculdroit2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, as in the first branch.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculdroit2.chiffre1.Text = chiffre2g
                        calculdroit2.chiffre2.Text = chiffre1d
                    Else
                        calculdroit2.chiffre1.Text = chiffre1d
                        calculdroit2.chiffre2.Text = chiffre2g
                    End If
                    calculdroit2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculdroit2.chiffre1.Text = chiffre2g
                        calculdroit2.chiffre2.Text = chiffre1d
                    Else
                        calculdroit2.chiffre1.Text = chiffre1d
                        calculdroit2.chiffre2.Text = chiffre2g
                    End If
                    calculdroit2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculdroit2.chiffre3.Text = chiffre3d
                        calculdroit2.chiffre4.Text = chiffre1g
                        calculdroit2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdroit2.chiffre3.Text = chiffre3d
                            calculdroit2.chiffre4.Text = chiffre1g
                        Else
                            calculdroit2.chiffre3.Text = chiffre1g
                            calculdroit2.chiffre4.Text = chiffre3d
                        End If
                        calculdroit2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculdroit2.chiffre3.Text = chiffre3d
                            calculdroit2.chiffre4.Text = chiffre1g
                        Else
                            calculdroit2.chiffre3.Text = chiffre1g
                            calculdroit2.chiffre4.Text = chiffre3d
                        End If
                        calculdroit2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdroit2.chiffre3.Text = chiffre3d
                            calculdroit2.chiffre4.Text = chiffre1g
                        Else
                            calculdroit2.chiffre3.Text = chiffre1g
                            calculdroit2.chiffre4.Text = chiffre3d
                        End If
                        calculdroit2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdroit2.chiffre5.Text = chiffre4h
                        calculdroit2.chiffre6.Text = chiffre1b
                        calculdroit2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculdroit2.chiffre5.Text = chiffre4h
                            calculdroit2.chiffre6.Text = chiffre1b
                        Else
                            calculdroit2.chiffre5.Text = chiffre1b
                            calculdroit2.chiffre6.Text = chiffre4h
                        End If
                        calculdroit2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculdroit2.chiffre5.Text = chiffre4h
                            calculdroit2.chiffre6.Text = chiffre1b
                        Else
                            calculdroit2.chiffre5.Text = chiffre1b
                            calculdroit2.chiffre6.Text = chiffre4h
                        End If
                        calculdroit2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculdroit2.chiffre5.Text = chiffre4h
                            calculdroit2.chiffre6.Text = chiffre1b
                        Else
                            calculdroit2.chiffre5.Text = chiffre1b
                            calculdroit2.chiffre6.Text = chiffre4h
                        End If
                        calculdroit2.signe3.Text = ":"
                    End If
                End If
                ' Absent rows and the total are set to "/" and disabled, as for the first window.
                If trd2 = 0 Then
                    calculdroit2.chiffre3.Text = "/"
                    calculdroit2.chiffre4.Text = "/"
                    calculdroit2.resultat2.Text = "/"
                    calculdroit2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculdroit2.chiffre5.Text = "/"
                    calculdroit2.chiffre6.Text = "/"
                    calculdroit2.resultat3.Text = "/"
                    calculdroit2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculdroit2.total.Text = "/"
                    calculdroit2.total.Enabled = False
                End If
                ' The m labels follow the same chiffremultiple rule as the first window.
                If chiffremultiple = 1 Then
                    calculdroit2.m1.Text = nombrechiffre & " x"
                    calculdroit2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdroit2.m3.Text = nombrechiffre & " x"
                        calculdroit2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculdroit2.m5.Text = nombrechiffre & " x"
                        calculdroit2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third branch, tried only when neither side anchor matched. The tile is placed 53 px
        ' above an anchor, using the anchor's h colour (1 or 4) and its h number. The anchor scan
        ' uses the same socle1 height filter as the other branches.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' This tests the tile's Top against ctrl.Top - 53 within ±10, and
                                ' its Left against the anchor's Left. Example: anchor at Top 300,
                                ' Left 120, tile released at Top 250, Left 126. Then 250 - 300 +
                                ' 53 = 3 and 126 - 120 = 6, so the tile snaps to Top 247, Left
                                ' 120.
                                If triangle15_5.Top - ctrl.Top + 53 <= 10 And triangle15_5.Top - ctrl.Top + 53 >= -10 And triangle15_5.Left - ctrl.Left <= 10 And triangle15_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile snaps directly above the anchor and is marked
                                        ' as placed. chiffre2h then feeds row 1 against chiffre1b.
                                        triangle15_5.Top = ctrl.Top - 53
                                        triangle15_5.Left = ctrl.Left
                                        triangle15_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbour exactly 30 px to the left with d colour 3 or 4, recorded as chiffre3d
            ' for row 2.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle15_5.Left - 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Side neighbour exactly 30 px to the right with g colour 2 or 4. A wrong colour
            ' undoes the placement, as in the other neighbour checks.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle15_5.Left + 30 = ctrl3.Left And triangle15_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check on odd-suffixed tiles before any window opens.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then
                                    triangle15_5.Enabled = True
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    triangle15_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' Rows for this branch: chiffre2h with chiffre1b, then chiffre3d with chiffre1g
                ' when trd3 is set, then chiffre4h with chiffre1b when trh3 is set.
                Dim calculdroit3 As New calculseul
                calculdroit3.Show()
                If operation = 1 Then
                    calculdroit3.chiffre1.Text = chiffre2h
                    calculdroit3.chiffre2.Text = chiffre1b
                    calculdroit3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculdroit3.chiffre1.Text = chiffre2h
                        calculdroit3.chiffre2.Text = chiffre1b
                    Else
                        calculdroit3.chiffre1.Text = chiffre1b
                        calculdroit3.chiffre2.Text = chiffre2h
                    End If
                    calculdroit3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, as in the other branches.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculdroit3.chiffre1.Text = chiffre2h
                        calculdroit3.chiffre2.Text = chiffre1b
                    Else
                        calculdroit3.chiffre1.Text = chiffre1b
                        calculdroit3.chiffre2.Text = chiffre2h
                    End If
                    calculdroit3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculdroit3.chiffre1.Text = chiffre2h
                        calculdroit3.chiffre2.Text = chiffre1b
                    Else
                        calculdroit3.chiffre1.Text = chiffre1b
                        calculdroit3.chiffre2.Text = chiffre2h
                    End If
                    calculdroit3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculdroit3.chiffre3.Text = chiffre3d
                        calculdroit3.chiffre4.Text = chiffre1g
                        calculdroit3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdroit3.chiffre3.Text = chiffre3d
                            calculdroit3.chiffre4.Text = chiffre1g
                        Else
                            calculdroit3.chiffre3.Text = chiffre1g
                            calculdroit3.chiffre4.Text = chiffre3d
                        End If
                        calculdroit3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculdroit3.chiffre3.Text = chiffre3d
                            calculdroit3.chiffre4.Text = chiffre1g
                        Else
                            calculdroit3.chiffre3.Text = chiffre1g
                            calculdroit3.chiffre4.Text = chiffre3d
                        End If
                        calculdroit3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdroit3.chiffre3.Text = chiffre3d
                            calculdroit3.chiffre4.Text = chiffre1g
                        Else
                            calculdroit3.chiffre3.Text = chiffre1g
                            calculdroit3.chiffre4.Text = chiffre3d
                        End If
                        calculdroit3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculdroit3.chiffre5.Text = chiffre4h
                        calculdroit3.chiffre6.Text = chiffre1b
                        calculdroit3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculdroit3.chiffre5.Text = chiffre4h
                            calculdroit3.chiffre6.Text = chiffre1b
                        Else
                            calculdroit3.chiffre5.Text = chiffre1b
                            calculdroit3.chiffre6.Text = chiffre4h
                        End If
                        calculdroit3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculdroit3.chiffre5.Text = chiffre4h
                            calculdroit3.chiffre6.Text = chiffre1b
                        Else
                            calculdroit3.chiffre5.Text = chiffre1b
                            calculdroit3.chiffre6.Text = chiffre4h
                        End If
                        calculdroit3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculdroit3.chiffre5.Text = chiffre4h
                            calculdroit3.chiffre6.Text = chiffre1b
                        Else
                            calculdroit3.chiffre5.Text = chiffre1b
                            calculdroit3.chiffre6.Text = chiffre4h
                        End If
                        calculdroit3.signe3.Text = ":"
                    End If
                End If
                ' Absent rows and the total are set to "/" and disabled, as in the other windows.
                If trd3 = 0 Then
                    calculdroit3.chiffre3.Text = "/"
                    calculdroit3.chiffre4.Text = "/"
                    calculdroit3.resultat2.Text = "/"
                    calculdroit3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculdroit3.chiffre5.Text = "/"
                    calculdroit3.chiffre6.Text = "/"
                    calculdroit3.resultat3.Text = "/"
                    calculdroit3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculdroit3.total.Text = "/"
                    calculdroit3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculdroit3.m1.Text = nombrechiffre & " x"
                    calculdroit3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculdroit3.m3.Text = nombrechiffre & " x"
                        calculdroit3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculdroit3.m5.Text = nombrechiffre & " x"
                        calculdroit3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A drop counts once, whichever branch snapped it. Every rejection and overlap path exits
        ' earlier, so only completed placements reach this point. The running total is shown in
        ' the compteur control.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor lay within the window for any of the three tests, so the tile is sent back to
        ' triangle15_2's position. This path never disables the tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_5.Top = triangle15_2.Top
            triangle15_5.Left = triangle15_2.Left
        End If
    End Sub
End Class
