' Handles the release of the mouse over one draggable tile, triangle60_5, on a form whose tiles
' sit in Panel1. Tiles are found by building names such as triangle12_4 and matching them against
' each control's Name. A drop near an already locked tile, on its right, on its left or above it,
' snaps and locks this tile once the facing edge colour, read through couleur_triangle, is
' accepted. Locked tiles touching the other sides are then picked up the same way, with chiffrage
' supplying their edge values, while a refused edge or an exact overlap sends the tile back to the
' spot held by triangle60_2. Every accepted placement opens a calculseul form filled with one to
' three sums built from the touching edge values and the shared operation setting, and increments
' the placed-tile counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Tries three anchor placements in a fixed order: to the right of a locked tile, to its left,
    ''' then above it. Each later placement is tried only when the flags of the earlier ones stayed
    ''' 0, so at most one can succeed. Any path that ends in Exit Sub returns before a calculseul
    ''' form is created and before the counter is touched.
    ''' </summary>
    Private Sub triangle60_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_5.MouseUpEvent
        ' One result form per anchor branch; at most one is created per release because the trg
        ' flags make the branches exclusive.
        Dim spl1 As calculseul, spl2 As calculseul, spl3 As calculseul
        ' The right button swaps this tile for triangle60_6 and brings that one to the front. The
        ' handler then leaves without the snap checks for triangle60_5.
        If e.button = 2 Then
            triangle60_5.Visible = False
            triangle60_6.Visible = True
            triangle60_6.BringToFront()
            Exit Sub
        End If
        ' Any button other than 2 reaches the snap logic below, but only button 1 clears the drag
        ' flag, so another button leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are class fields rather than locals, so each release starts them at 0. trgN
        ' records that anchor branch N snapped the tile; trdN and trhN record that a side or
        ' bottom neighbour was also found in that branch.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own edge values, each paired below with a neighbour's touching edge: 7 faces
        ' a tile on its left, 5 faces a tile on its right, and 2 faces a tile below it. They are
        ' shared fields, so they are set again on every release.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1b = 2
        ' Candidate anchors are only tiles numbered 1 to 61 whose names end in _2, _4 or _6; the
        ' overlap check further down looks at the odd suffixes instead. Each of the 183 name
        ' combinations scans all of Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must already be locked (disabled) and have its top more than
                        ' one tile height above the top of socle1, so tiles resting near socle1
                        ' are never anchors. Only the anchor searches apply this height rule; the
                        ' neighbour searches accept any locked tile.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. The trailing letter selects which edge
                            ' of the candidate is looked up, here the one facing this tile when
                            ' this tile lies to its right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle works from couleur1 and the code then reads
                            ' couleur. couleur1 must be set just before each call because both are
                            ' shared fields.
                            couleur_triangle()
                            ' Snap window: this tile's Top and Left must each be within 10 pixels
                            ' of the spot 30 pixels right of the candidate. With the candidate at
                            ' Left 100, Top 200, a drop at Left 135, Top 195 gives 135 - 130 = 5
                            ' and 195 - 200 = -5, so the tile snaps to Left 130, Top 200; a drop
                            ' at Left 145 gives 15 and the candidate is skipped.
                            If triangle60_5.Top - ctrl.Top <= 10 And triangle60_5.Top - ctrl.Top >= -10 And triangle60_5.Left - (ctrl.Left + 30) <= 10 And triangle60_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 3 and 4 are accepted on this edge. Any other value
                                ' sends the tile back at once, without looking at further
                                ' candidates.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage works from chiffre, set to the same edge name, and
                                    ' the value read back from chiffred becomes the candidate's
                                    ' number in row one.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the exact offset because the neighbour
                                    ' searches below compare positions with = and no tolerance.
                                    ' Disabling the tile marks it as locked in the same way as the
                                    ' candidates tested here.
                                    triangle60_5.Top = ctrl.Top
                                    triangle60_5.Left = ctrl.Left + 30
                                    triangle60_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The return spot is wherever triangle60_2 is at the moment of
                                    ' release.
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbour search, run only after a snap. A locked tile whose Left is exactly 30
        ' more than this tile's, at the same Top, is the tile on this tile's right, and its g edge
        ' faces this one.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle60_5.Left + 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                    ' The g edge accepts colours 2 and 4. A refusal here also
                                    ' re-enables this tile, undoing the lock set by the snap,
                                    ' before sending it back.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        triangle60_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Bottom-neighbour search: a locked tile exactly 53 pixels lower at the same Left sits
        ' below this tile, and its h edge is checked. 53 and 30 are the vertical and horizontal
        ' steps used by every position test in this handler.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle60_5.Top + 53 = ctrl3.Top And triangle60_5.Left = ctrl3.Left Then
                                    ' The h edge accepts any colour from 1 to 4, so only a value
                                    ' outside that range causes a refusal.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        triangle60_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on locked tiles with odd suffixes _1, _3 and _5. If one occupies exactly
        ' this tile's position, the placement is undone. The name test is needed because this
        ' tile's own suffix is odd and the snap has just disabled it, so without that test the
        ' tile would always collide with itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Both Top and Left must match exactly; a partial overlap does not
                            ' trigger the reset. The check also runs when nothing snapped, and
                            ' then compares against the released position.
                            If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                triangle60_5.Enabled = True
                                triangle60_5.Top = triangle60_2.Top
                                triangle60_5.Left = triangle60_2.Left
                                triangle60_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The first branch has passed every check by this point. The result form is built only
        ' when the tile snapped, and its rows are filled from the values gathered above.
        If trg1 = 1 Then
            ' Each successful release creates its own new calculseul form.
            spl1 = New calculseul()
            spl1.Show()
            ' Row one pairs the anchor's chiffre2d with this tile's chiffre1g. operation selects
            ' the sign, with 1 to 4 giving +, -, x and :; for any other value no operand or sign
            ' is assigned.
            If operation = 1 Then
                spl1.chiffre1.Text = chiffre2d
                spl1.chiffre2.Text = chiffre1g
                spl1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is placed first, so values 3 and 7 read 7 - 3.
                ' On a tie the Else path puts chiffre1g first, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    spl1.chiffre1.Text = chiffre2d
                    spl1.chiffre2.Text = chiffre1g
                Else
                    spl1.chiffre1.Text = chiffre1g
                    spl1.chiffre2.Text = chiffre2d
                End If
                spl1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Int(2 * Rnd() + 1) yields only 1 or 2 because
                ' Rnd is at least 0 and below 1: Rnd = 0.3 gives Int(1.6) = 1, and Rnd = 0.7 gives
                ' Int(2.4) = 2. This only decides which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    spl1.chiffre1.Text = chiffre2d
                    spl1.chiffre2.Text = chiffre1g
                Else
                    spl1.chiffre1.Text = chiffre1g
                    spl1.chiffre2.Text = chiffre2d
                End If
                spl1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    spl1.chiffre1.Text = chiffre2d
                    spl1.chiffre2.Text = chiffre1g
                Else
                    spl1.chiffre1.Text = chiffre1g
                    spl1.chiffre2.Text = chiffre2d
                End If
                spl1.signe1.Text = ":"
            End If
            ' Row two is filled only when a right neighbour was found. It pairs that neighbour's g
            ' value with chiffre1d under the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    spl1.chiffre3.Text = chiffre3g
                    spl1.chiffre4.Text = chiffre1d
                    spl1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        spl1.chiffre3.Text = chiffre3g
                        spl1.chiffre4.Text = chiffre1d
                    Else
                        spl1.chiffre3.Text = chiffre1d
                        spl1.chiffre4.Text = chiffre3g
                    End If
                    spl1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        spl1.chiffre3.Text = chiffre3g
                        spl1.chiffre4.Text = chiffre1d
                    Else
                        spl1.chiffre3.Text = chiffre1d
                        spl1.chiffre4.Text = chiffre3g
                    End If
                    spl1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        spl1.chiffre3.Text = chiffre3g
                        spl1.chiffre4.Text = chiffre1d
                    Else
                        spl1.chiffre3.Text = chiffre1d
                        spl1.chiffre4.Text = chiffre3g
                    End If
                    spl1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the bottom neighbour's h value with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    spl1.chiffre5.Text = chiffre4h
                    spl1.chiffre6.Text = chiffre1b
                    spl1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        spl1.chiffre5.Text = chiffre4h
                        spl1.chiffre6.Text = chiffre1b
                    Else
                        spl1.chiffre5.Text = chiffre1b
                        spl1.chiffre6.Text = chiffre4h
                    End If
                    spl1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        spl1.chiffre5.Text = chiffre4h
                        spl1.chiffre6.Text = chiffre1b
                    Else
                        spl1.chiffre5.Text = chiffre1b
                        spl1.chiffre6.Text = chiffre4h
                    End If
                    spl1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        spl1.chiffre5.Text = chiffre4h
                        spl1.chiffre6.Text = chiffre1b
                    Else
                        spl1.chiffre5.Text = chiffre1b
                        spl1.chiffre6.Text = chiffre4h
                    End If
                    spl1.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows / in both operands and in its answer field, and that
            ' answer field is disabled so it cannot take input.
            If trd1 = 0 Then
                spl1.chiffre3.Text = "/"
                spl1.chiffre4.Text = "/"
                spl1.resultat2.Text = "/"
                spl1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                spl1.chiffre5.Text = "/"
                spl1.chiffre6.Text = "/"
                spl1.resultat3.Text = "/"
                spl1.resultat3.Enabled = False
            End If
            ' The total field is disabled only when row one is the sole row in use; one extra row
            ' keeps it active.
            If trd1 = 0 And trh1 = 0 Then
                spl1.total.Text = "/"
                spl1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a used row gets nombrechiffre
            ' followed by " x" as a prefix, for example 3 x. Labels of rows shown as / are left
            ' unchanged.
            If chiffremultiple = 1 Then
                spl1.m1.Text = CStr(nombrechiffre) + " x"
                spl1.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    spl1.m3.Text = CStr(nombrechiffre) + " x"
                    spl1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    spl1.m5.Text = CStr(nombrechiffre) + " x"
                    spl1.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If

        ' Second branch, tried only when the first did not snap. It uses the same candidate set
        ' and height rule, but the tile must land 30 pixels left of the anchor, and the anchor's g
        ' edge is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Same 10-pixel window, now around Left - 30: with the anchor at
                                ' Left 100, Top 200, a drop at Left 62 gives 62 - 70 = -8, and the
                                ' tile snaps to Left 70.
                                If triangle60_5.Top - ctrl.Top <= 10 And triangle60_5.Top - ctrl.Top >= -10 And triangle60_5.Left - (ctrl.Left - 30) <= 10 And triangle60_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_5.Top = ctrl.Top
                                        triangle60_5.Left = ctrl.Left - 30
                                        triangle60_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbour search: a locked tile exactly 30 pixels further left at the same Top
            ' has its d edge facing this tile. It is accepted for colours 3 or 4, and its value is
            ' stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle60_5.Left - 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Bottom neighbour, found the same way as in the first branch, filling chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle60_5.Top + 53 = ctrl3.Top And triangle60_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for this branch's final position, with the same
            ' exclusion of this tile by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                    triangle60_5.Enabled = True
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    triangle60_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The anchor lies to the right here, so row one pairs chiffre2g with chiffre1d, and
            ' row two pairs the left neighbour's chiffre3d with chiffre1g. The ordering by
            ' operation matches the first branch.
            If trg2 = 1 Then
                spl2 = New calculseul()
                spl2.Show()
                If operation = 1 Then
                    spl2.chiffre1.Text = chiffre2g
                    spl2.chiffre2.Text = chiffre1d
                    spl2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        spl2.chiffre1.Text = chiffre2g
                        spl2.chiffre2.Text = chiffre1d
                    Else
                        spl2.chiffre1.Text = chiffre1d
                        spl2.chiffre2.Text = chiffre2g
                    End If
                    spl2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        spl2.chiffre1.Text = chiffre2g
                        spl2.chiffre2.Text = chiffre1d
                    Else
                        spl2.chiffre1.Text = chiffre1d
                        spl2.chiffre2.Text = chiffre2g
                    End If
                    spl2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        spl2.chiffre1.Text = chiffre2g
                        spl2.chiffre2.Text = chiffre1d
                    Else
                        spl2.chiffre1.Text = chiffre1d
                        spl2.chiffre2.Text = chiffre2g
                    End If
                    spl2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        spl2.chiffre3.Text = chiffre3d
                        spl2.chiffre4.Text = chiffre1g
                        spl2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            spl2.chiffre3.Text = chiffre3d
                            spl2.chiffre4.Text = chiffre1g
                        Else
                            spl2.chiffre3.Text = chiffre1g
                            spl2.chiffre4.Text = chiffre3d
                        End If
                        spl2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            spl2.chiffre3.Text = chiffre3d
                            spl2.chiffre4.Text = chiffre1g
                        Else
                            spl2.chiffre3.Text = chiffre1g
                            spl2.chiffre4.Text = chiffre3d
                        End If
                        spl2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            spl2.chiffre3.Text = chiffre3d
                            spl2.chiffre4.Text = chiffre1g
                        Else
                            spl2.chiffre3.Text = chiffre1g
                            spl2.chiffre4.Text = chiffre3d
                        End If
                        spl2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        spl2.chiffre5.Text = chiffre4h
                        spl2.chiffre6.Text = chiffre1b
                        spl2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            spl2.chiffre5.Text = chiffre4h
                            spl2.chiffre6.Text = chiffre1b
                        Else
                            spl2.chiffre5.Text = chiffre1b
                            spl2.chiffre6.Text = chiffre4h
                        End If
                        spl2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            spl2.chiffre5.Text = chiffre4h
                            spl2.chiffre6.Text = chiffre1b
                        Else
                            spl2.chiffre5.Text = chiffre1b
                            spl2.chiffre6.Text = chiffre4h
                        End If
                        spl2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            spl2.chiffre5.Text = chiffre4h
                            spl2.chiffre6.Text = chiffre1b
                        Else
                            spl2.chiffre5.Text = chiffre1b
                            spl2.chiffre6.Text = chiffre4h
                        End If
                        spl2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    spl2.chiffre3.Text = "/"
                    spl2.chiffre4.Text = "/"
                    spl2.resultat2.Text = "/"
                    spl2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    spl2.chiffre5.Text = "/"
                    spl2.chiffre6.Text = "/"
                    spl2.resultat3.Text = "/"
                    spl2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    spl2.total.Text = "/"
                    spl2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    spl2.m1.Text = CStr(nombrechiffre) + " x"
                    spl2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        spl2.m3.Text = CStr(nombrechiffre) + " x"
                        spl2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        spl2.m5.Text = CStr(nombrechiffre) + " x"
                        spl2.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If
        ' Third branch, tried only when neither side placement snapped: the tile is placed above a
        ' locked anchor, and the anchor's h edge is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test reduces to Top within 10 pixels of ctrl.Top - 53 and
                                ' Left within 10 of ctrl.Left. With the anchor at Top 300, a drop
                                ' at Top 250 gives 250 - 300 + 53 = 3, and the tile snaps to Top
                                ' 247.
                                If triangle60_5.Top - ctrl.Top + 53 <= 10 And triangle60_5.Top - ctrl.Top + 53 >= -10 And triangle60_5.Left - ctrl.Left <= 10 And triangle60_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile snaps exactly one vertical step above the
                                        ' anchor; chiffre2h is then paired with chiffre1b in row
                                        ' one.
                                        triangle60_5.Top = ctrl.Top - 53
                                        triangle60_5.Left = ctrl.Left
                                        triangle60_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the placed tile, found as in the second branch and stored in
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle60_5.Left - 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour, found as in the first branch. This search sets the same trd3 flag
            ' and stores its value in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle60_5.Left + 30 = ctrl3.Left And triangle60_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Final overlap check for the third branch.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                    triangle60_5.Enabled = True
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    triangle60_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the bottom anchor's chiffre2h with chiffre1b, and row two pairs
            ' chiffre3d with chiffre1g; the sign and operand order follow operation as before.
            If trg3 = 1 Then
                spl3 = New calculseul()
                spl3.Show()
                If operation = 1 Then
                    spl3.chiffre1.Text = chiffre2h
                    spl3.chiffre2.Text = chiffre1b
                    spl3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        spl3.chiffre1.Text = chiffre2h
                        spl3.chiffre2.Text = chiffre1b
                    Else
                        spl3.chiffre1.Text = chiffre1b
                        spl3.chiffre2.Text = chiffre2h
                    End If
                    spl3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        spl3.chiffre1.Text = chiffre2h
                        spl3.chiffre2.Text = chiffre1b
                    Else
                        spl3.chiffre1.Text = chiffre1b
                        spl3.chiffre2.Text = chiffre2h
                    End If
                    spl3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        spl3.chiffre1.Text = chiffre2h
                        spl3.chiffre2.Text = chiffre1b
                    Else
                        spl3.chiffre1.Text = chiffre1b
                        spl3.chiffre2.Text = chiffre2h
                    End If
                    spl3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        spl3.chiffre3.Text = chiffre3d
                        spl3.chiffre4.Text = chiffre1g
                        spl3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            spl3.chiffre3.Text = chiffre3d
                            spl3.chiffre4.Text = chiffre1g
                        Else
                            spl3.chiffre3.Text = chiffre1g
                            spl3.chiffre4.Text = chiffre3d
                        End If
                        spl3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            spl3.chiffre3.Text = chiffre3d
                            spl3.chiffre4.Text = chiffre1g
                        Else
                            spl3.chiffre3.Text = chiffre1g
                            spl3.chiffre4.Text = chiffre3d
                        End If
                        spl3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            spl3.chiffre3.Text = chiffre3d
                            spl3.chiffre4.Text = chiffre1g
                        Else
                            spl3.chiffre3.Text = chiffre1g
                            spl3.chiffre4.Text = chiffre3d
                        End If
                        spl3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        spl3.chiffre5.Text = chiffre4h
                        spl3.chiffre6.Text = chiffre1b
                        spl3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            spl3.chiffre5.Text = chiffre4h
                            spl3.chiffre6.Text = chiffre1b
                        Else
                            spl3.chiffre5.Text = chiffre1b
                            spl3.chiffre6.Text = chiffre4h
                        End If
                        spl3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            spl3.chiffre5.Text = chiffre4h
                            spl3.chiffre6.Text = chiffre1b
                        Else
                            spl3.chiffre5.Text = chiffre1b
                            spl3.chiffre6.Text = chiffre4h
                        End If
                        spl3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            spl3.chiffre5.Text = chiffre4h
                            spl3.chiffre6.Text = chiffre1b
                        Else
                            spl3.chiffre5.Text = chiffre1b
                            spl3.chiffre6.Text = chiffre4h
                        End If
                        spl3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    spl3.chiffre3.Text = "/"
                    spl3.chiffre4.Text = "/"
                    spl3.resultat2.Text = "/"
                    spl3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    spl3.chiffre5.Text = "/"
                    spl3.chiffre6.Text = "/"
                    spl3.resultat3.Text = "/"
                    spl3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    spl3.total.Text = "/"
                    spl3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    spl3.m1.Text = CStr(nombrechiffre) + " x"
                    spl3.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        spl3.m3.Text = CStr(nombrechiffre) + " x"
                        spl3.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        spl3.m5.Text = CStr(nombrechiffre) + " x"
                        spl3.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If
        ' The counter rises by one for each release that snapped the tile in any branch. Releases
        ' that ended in Exit Sub never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No branch snapped, so the tile returns to the position of triangle60_2, the same spot
        ' every refusal sends it to.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_5.Top = triangle60_2.Top
            triangle60_5.Left = triangle60_2.Left
        End If
    End Sub


End Class
