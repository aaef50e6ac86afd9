' Settles the draggable tile triangle34_5 when a mouse button is released over it. It snaps the
' tile beside a tile already placed on Panel1, then opens a calculseul exercise built from the
' numbers on the touching edges. Three placement attempts run in order, and each later one runs
' only when the earlier ones found no anchor: the tile may be dropped to the right of a placed
' tile, to its left, or above it, within 10 pixels of the exact slot. After a snap, further scans
' look for placed neighbours on the other sides. Each edge's colour code is read through
' couleur_triangle and its number through chiffrage; both take their key in couleur1 or chiffre
' and hand results back in shared fields. A wrong colour, or another tile already in the slot,
' sends triangle34_5 back to triangle34_2's coordinates and ends the handler; a success starts
' Timer2, sets valide, fills the exercise rows according to operation and increments
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in one pass, top to bottom. The three placement attempts are each followed by
    ''' neighbour searches and an overlap check, and a successful one by a calculseul exercise.
    ''' Every rejection returns the tile to triangle34_2's coordinates and leaves with Exit Sub
    ''' before the counter update at the end.
    ''' </summary>
    Private Sub triangle34_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_5.MouseUpEvent
        ' A right-button release swaps this tile for triangle34_6, which is shown in its place and
        ' brought to the front. The placement logic below does not run after a right release.
        If e.button = 2 Then
            triangle34_5.Visible = False
            triangle34_6.Visible = True
            triangle34_6.BringToFront()
            Exit Sub
        End If
        ' Any button value other than 2 still runs the placement logic below, but only value 1
        ' clears _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are reset on each release so a previous drop cannot carry into this one.
        ' trgN records that attempt N snapped the tile, trdN that a side neighbour was matched and
        ' trhN that a neighbour below was matched; the counter update and fallback at the end read
        ' only the trg flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own fixed numbers, one per edge. chiffre1g meets a neighbour's 'd' value
        ' when that neighbour touches the tile's left side, chiffre1d meets a neighbour's 'g'
        ' value on the right side, and chiffre1b meets the 'h' value of the tile directly below.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1b = 8
        ' Attempt 1 looks for a placed tile whose right side the dropped tile was released
        ' against. Only names ending in _2, _4 and _6 for numbers 1 to 61 are built, 183 names in
        ' all, and for each one the whole Panel1.Controls collection is walked; a name with no
        ' control simply matches nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed, the same state every successful snap
                        ' below gives triangle34_5. The Top test keeps only tiles lying more than
                        ' one triangle1_1 height above socle1: with socle1.Top = 500 and a height
                        ' of 50, the candidate's Top must be less than 450.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_4" gives the key "coul12_4d"; a length of 12 exceeds any
                            ' suffix built here, so the whole remainder is taken.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' The test below reads couleur straight after this call, with couleur1
                            ' as its input, so couleur1 has to be assigned first.
                            couleur_triangle()
                            ' Snap window: the tile must lie within 10 pixels, vertically and
                            ' horizontally, of the slot 30 pixels right of the candidate. Example:
                            ' candidate at Left 100, Top 200 and tile released at Left 135, Top
                            ' 195 give 135 - 130 = 5 and 195 - 200 = -5, both inside the window,
                            ' so it is a hit.
                            If triangle34_5.Top - ctrl.Top <= 10 And triangle34_5.Top - ctrl.Top >= -10 And triangle34_5.Left - (ctrl.Left + 30) <= 10 And triangle34_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' A 'd' edge accepts codes 3 and 4. Throughout this handler 'g'
                                ' edges accept 2 and 4 and 'h' edges 1 and 4, so code 4 passes on
                                ' every edge.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage follows the same pattern as couleur_triangle: the
                                    ' key goes in through chiffre and the value comes back in
                                    ' chiffred. It is kept in chiffre2d because row 1 of the
                                    ' exercise is built from it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact slot lets the later neighbour and
                                    ' overlap tests compare positions with plain equality.
                                    ' Continuing the example, the tile moves to Left 130, Top 200.
                                    triangle34_5.Top = ctrl.Top
                                    triangle34_5.Left = ctrl.Left + 30
                                    ' The tile now carries the placed state that the scans look
                                    ' for in other tiles. The loops keep running after this, so
                                    ' another candidate in range later in the scan can move the
                                    ' tile again.
                                    triangle34_5.Enabled = False

                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor's edge ends the handler with
                                    ' the tile back at triangle34_2's coordinates, so no exercise
                                    ' opens and compteurtriangle is not incremented.
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' With the tile snapped, look for a placed tile touching its right side: 30 pixels further
        ' right on the same row. Equality is exact here, relying on both tiles sitting on snapped
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2
                    ' The same name scheme and control walk as attempt 1, but without the height
                    ' limit against socle1, so any placed tile can count as a neighbour.
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle34_5.Left + 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then

                                    ' A right neighbour's 'g' edge must carry code 2 or 4. Its
                                    ' value becomes chiffre3g and trd1 marks that row 2 of the
                                    ' exercise will be filled.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the anchor mismatch path, this rejection also
                                        ' re-enables the tile, undoing the Enabled = False set
                                        ' when it snapped, so it can be dragged again.
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        triangle34_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' Look for a placed tile directly below: same Left and a Top exactly 53 pixels greater. A
        ' tile snapped at Top 200 matches a neighbour at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle34_5.Top + 53 = ctrl3.Top And triangle34_5.Left = ctrl3.Left Then
                                    ' The lower tile's 'h' edge must carry code 1 or 4. Its value
                                    ' goes to chiffre4h, which row 3 pairs with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        triangle34_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If

        ' Overlap check, run whether or not attempt 1 snapped. The names ending in _1, _3 and _5
        ' are scanned, and any placed one other than triangle34_5 sitting at exactly this tile's
        ' position rejects the drop before an exercise is shown.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then

                                ' The tile is made draggable again, and the early exit also skips
                                ' the counter update at the end.
                                triangle34_5.Enabled = True
                                triangle34_5.Top = triangle34_2.Top
                                triangle34_5.Left = triangle34_2.Left
                                triangle34_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next


        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each successful placement. This
            ' handler fills its labels and keeps no reference to it once it returns.
            Dim calcul34_5 As New calculseul
            calcul34_5.Show()

            ' Timer2 and valide are set when the exercise opens; what they drive is handled
            ' outside this handler.
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the anchor's value with this tile's chiffre1g (3), and operation picks
            ' the sign. Value 1 is addition in fixed order, 2 and 4 are subtraction and division
            ' with the larger number first, and 3 is multiplication in random order; any other
            ' value leaves row 1 unfilled.
            If operation = 1 Then
                calcul34_5.chiffre1.Text = CStr(chiffre2d)
                calcul34_5.chiffre2.Text = CStr(chiffre1g)
                calcul34_5.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger number first keeps the difference non-negative: chiffre2d = 5
                ' shows "5 - 3", while chiffre2d = 1 shows "3 - 1". On a tie the Else branch runs
                ' and shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calcul34_5.chiffre1.Text = CStr(chiffre2d)
                    calcul34_5.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul34_5.chiffre1.Text = CStr(chiffre1g)
                    calcul34_5.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul34_5.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each about half the time. A result of 1 puts the neighbour's value first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul34_5.chiffre1.Text = CStr(chiffre2d)
                    calcul34_5.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul34_5.chiffre1.Text = CStr(chiffre1g)
                    calcul34_5.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul34_5.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so chiffre2d = 6 shows
                ' "6 : 3". Only the order is chosen; nothing here checks that the division comes
                ' out even.
                If chiffre2d > chiffre1g Then
                    calcul34_5.chiffre1.Text = CStr(chiffre2d)
                    calcul34_5.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul34_5.chiffre1.Text = CStr(chiffre1g)
                    calcul34_5.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul34_5.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with this tile's chiffre1d (2), under
            ' the same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul34_5.chiffre3.Text = CStr(chiffre3g)
                    calcul34_5.chiffre4.Text = CStr(chiffre1d)
                    calcul34_5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul34_5.chiffre3.Text = CStr(chiffre3g)
                        calcul34_5.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul34_5.chiffre3.Text = CStr(chiffre1d)
                        calcul34_5.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul34_5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul34_5.chiffre3.Text = CStr(chiffre3g)
                        calcul34_5.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul34_5.chiffre3.Text = CStr(chiffre1d)
                        calcul34_5.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul34_5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul34_5.chiffre3.Text = CStr(chiffre3g)
                        calcul34_5.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul34_5.chiffre3.Text = CStr(chiffre1d)
                        calcul34_5.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul34_5.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b (8). With operation 2 and
            ' chiffre4h = 5, the larger-first rule shows "8 - 5".
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul34_5.chiffre5.Text = CStr(chiffre4h)
                    calcul34_5.chiffre6.Text = CStr(chiffre1b)
                    calcul34_5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul34_5.chiffre5.Text = CStr(chiffre4h)
                        calcul34_5.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul34_5.chiffre5.Text = CStr(chiffre1b)
                        calcul34_5.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul34_5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul34_5.chiffre5.Text = CStr(chiffre4h)
                        calcul34_5.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul34_5.chiffre5.Text = CStr(chiffre1b)
                        calcul34_5.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul34_5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul34_5.chiffre5.Text = CStr(chiffre4h)
                        calcul34_5.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul34_5.chiffre5.Text = CStr(chiffre1b)
                        calcul34_5.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul34_5.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" and its result box is disabled, so answers
            ' can only be typed into rows with real pairs.
            If trd1 = 0 Then
                calcul34_5.chiffre3.Text = "/"
                calcul34_5.chiffre4.Text = "/"
                calcul34_5.resultat2.Text = "/"
                calcul34_5.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul34_5.chiffre5.Text = "/"
                calcul34_5.chiffre6.Text = "/"
                calcul34_5.resultat3.Text = "/"
                calcul34_5.resultat3.Enabled = False
            End If
            ' With neither row 2 nor row 3 filled, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul34_5.total.Text = "/"
                calcul34_5.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operand labels of each filled row get nombrechiffre
            ' followed by " x", so nombrechiffre = 10 gives "10 x". Rows shown as "/" get no
            ' multiplier label.
            If chiffremultiple = 1 Then
                calcul34_5.m1.Text = CStr(nombrechiffre) + " x"
                calcul34_5.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul34_5.m3.Text = CStr(nombrechiffre) + " x"
                    calcul34_5.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul34_5.m5.Text = CStr(nombrechiffre) + " x"
                    calcul34_5.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If

        ' Attempt 2 runs only when attempt 1 did not snap. It repeats the same scan, but the slot
        ' is 30 pixels left of a placed tile and the anchor's 'g' edge is read.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a tile released at
                                ' Left 62, Top 208 give 62 - 70 = -8 and 208 - 200 = 8, both
                                ' within 10, so the tile snaps to Left 70, Top 200.
                                If triangle34_5.Top - ctrl.Top <= 10 And triangle34_5.Top - ctrl.Top >= -10 And triangle34_5.Left - (ctrl.Left - 30) <= 10 And triangle34_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g keeps the anchor's value for row 1, where it
                                        ' meets chiffre1d because the anchor touches this tile's
                                        ' right side.
                                        chiffre2g = chiffreg

                                        triangle34_5.Top = ctrl.Top
                                        triangle34_5.Left = ctrl.Left - 30
                                        triangle34_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only in this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Neighbour on the left of the snapped tile: exactly 30 pixels left on the same row.
            ' Its 'd' edge, with code 3 or 4, supplies chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle34_5.Left - 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' The search for a neighbour below is the same as in attempt 1. It can share chiffre4h
            ' with that attempt because at most one attempt snaps per release.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle34_5.Top + 53 = ctrl3.Top And triangle34_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If
            ' Second overlap check, against the position attempt 2 may have snapped to. It runs
            ' even when trg2 is 0.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then

                                    triangle34_5.Enabled = True
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    triangle34_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Exercise for attempt 2. Row 1 pairs chiffre2g with chiffre1d, row 2 the left
            ' neighbour's chiffre3d with chiffre1g, and row 3 the lower neighbour with chiffre1b.
            If trg2 = 1 Then

                Dim calcul34_5 As New calculseul
                calcul34_5.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul34_5.chiffre1.Text = CStr(chiffre2g)
                    calcul34_5.chiffre2.Text = CStr(chiffre1d)
                    calcul34_5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in attempt 1, subtraction and division put the larger number first. With
                    ' chiffre1d fixed at 2, chiffre2g = 7 shows "7 - 2" and chiffre2g = 1 shows "2
                    ' - 1".
                    If chiffre2g > chiffre1d Then
                        calcul34_5.chiffre1.Text = CStr(chiffre2g)
                        calcul34_5.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul34_5.chiffre1.Text = CStr(chiffre1d)
                        calcul34_5.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul34_5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul34_5.chiffre1.Text = CStr(chiffre2g)
                        calcul34_5.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul34_5.chiffre1.Text = CStr(chiffre1d)
                        calcul34_5.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul34_5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul34_5.chiffre1.Text = CStr(chiffre2g)
                        calcul34_5.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul34_5.chiffre1.Text = CStr(chiffre1d)
                        calcul34_5.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul34_5.signe1.Text = ":"
                End If

                ' Row 2 mirrors attempt 1: there the right neighbour met chiffre1d, here the left
                ' neighbour's chiffre3d meets chiffre1g (3).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul34_5.chiffre3.Text = CStr(chiffre3d)
                        calcul34_5.chiffre4.Text = CStr(chiffre1g)
                        calcul34_5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul34_5.chiffre3.Text = CStr(chiffre3d)
                            calcul34_5.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul34_5.chiffre3.Text = CStr(chiffre1g)
                            calcul34_5.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul34_5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul34_5.chiffre3.Text = CStr(chiffre3d)
                            calcul34_5.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul34_5.chiffre3.Text = CStr(chiffre1g)
                            calcul34_5.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul34_5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul34_5.chiffre3.Text = CStr(chiffre3d)
                            calcul34_5.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul34_5.chiffre3.Text = CStr(chiffre1g)
                            calcul34_5.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul34_5.signe2.Text = ":"
                    End If
                End If

                ' Row 3 matches attempt 1's row 3 but is driven by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul34_5.chiffre5.Text = CStr(chiffre4h)
                        calcul34_5.chiffre6.Text = CStr(chiffre1b)
                        calcul34_5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul34_5.chiffre5.Text = CStr(chiffre4h)
                            calcul34_5.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul34_5.chiffre5.Text = CStr(chiffre1b)
                            calcul34_5.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul34_5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul34_5.chiffre5.Text = CStr(chiffre4h)
                            calcul34_5.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul34_5.chiffre5.Text = CStr(chiffre1b)
                            calcul34_5.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul34_5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul34_5.chiffre5.Text = CStr(chiffre4h)
                            calcul34_5.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul34_5.chiffre5.Text = CStr(chiffre1b)
                            calcul34_5.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul34_5.signe3.Text = ":"
                    End If
                End If

                ' Placeholders and disabled boxes follow the same rules as attempt 1, keyed on
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calcul34_5.chiffre3.Text = "/"
                    calcul34_5.chiffre4.Text = "/"
                    calcul34_5.resultat2.Text = "/"
                    calcul34_5.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul34_5.chiffre5.Text = "/"
                    calcul34_5.chiffre6.Text = "/"
                    calcul34_5.resultat3.Text = "/"
                    calcul34_5.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul34_5.total.Text = "/"
                    calcul34_5.total.Enabled = False
                End If

                ' Multiplier labels are filled as in attempt 1, only for the rows attempt 2
                ' filled.
                If chiffremultiple = 1 Then
                    calcul34_5.m1.Text = CStr(nombrechiffre) + " x"
                    calcul34_5.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul34_5.m3.Text = CStr(nombrechiffre) + " x"
                        calcul34_5.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcul34_5.m5.Text = CStr(nombrechiffre) + " x"
                        calcul34_5.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side placement found an anchor. The tile is matched
        ' above a placed tile, using the anchor's 'h' edge, which must carry code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The window centres on the slot 53 pixels above the anchor: Top -
                                ' ctrl.Top + 53 near zero means Top is near ctrl.Top - 53.
                                ' Example: anchor at Top 300, Left 100 and tile at Top 245, Left
                                ' 104 give 245 - 300 + 53 = -2 and 104 - 100 = 4, so the tile
                                ' snaps to Top 247, Left 100.
                                If triangle34_5.Top - ctrl.Top + 53 <= 10 And triangle34_5.Top - ctrl.Top + 53 >= -10 And triangle34_5.Left - ctrl.Left <= 10 And triangle34_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h keeps the anchor's value for row 1, where it
                                        ' meets chiffre1b because the anchor lies below this tile.
                                        chiffre2h = chiffreh


                                        triangle34_5.Top = ctrl.Top - 53
                                        triangle34_5.Left = ctrl.Left
                                        triangle34_5.Enabled = False

                                        trg3 = 1
                                    Else
                                        ' Rejection path, as in the other attempts: back to
                                        ' triangle34_2's coordinates and out of the handler.
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Side neighbours of a tile placed above another, first on the left: exactly 30 pixels
            ' away on the same row, with a 'd' edge of code 3 or 4 giving chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle34_5.Left - 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Then on the right, with a 'g' edge of code 2 or 4 giving chiffre3g. Both side
            ' searches raise the same trd3 flag, and this attempt does not search for a tile
            ' below.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle34_5.Left + 30 = ctrl3.Left And triangle34_5.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If
            ' Third overlap check, against the position attempt 3 may have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then

                                    triangle34_5.Enabled = True
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    triangle34_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Exercise for attempt 3. Row 1 pairs chiffre2h with chiffre1b; when trd3 is 1, row 2
            ' is built from chiffre3d and chiffre1g.
            If trg3 = 1 Then

                Dim calcul34_5 As New calculseul
                calcul34_5.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' With operation 1 the anchor's value comes first, so chiffre2h = 4 shows "4 +
                    ' 8".
                    calcul34_5.chiffre1.Text = CStr(chiffre2h)
                    calcul34_5.chiffre2.Text = CStr(chiffre1b)
                    calcul34_5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul34_5.chiffre1.Text = CStr(chiffre2h)
                        calcul34_5.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul34_5.chiffre1.Text = CStr(chiffre1b)
                        calcul34_5.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul34_5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul34_5.chiffre1.Text = CStr(chiffre2h)
                        calcul34_5.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul34_5.chiffre1.Text = CStr(chiffre1b)
                        calcul34_5.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul34_5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul34_5.chiffre1.Text = CStr(chiffre2h)
                        calcul34_5.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul34_5.chiffre1.Text = CStr(chiffre1b)
                        calcul34_5.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul34_5.signe1.Text = ":"
                End If

                ' Row 2 uses the same operation rules as the other attempts, gated by trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul34_5.chiffre3.Text = CStr(chiffre3d)
                        calcul34_5.chiffre4.Text = CStr(chiffre1g)
                        calcul34_5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul34_5.chiffre3.Text = CStr(chiffre3d)
                            calcul34_5.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul34_5.chiffre3.Text = CStr(chiffre1g)
                            calcul34_5.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul34_5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul34_5.chiffre3.Text = CStr(chiffre3d)
                            calcul34_5.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul34_5.chiffre3.Text = CStr(chiffre1g)
                            calcul34_5.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul34_5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul34_5.chiffre3.Text = CStr(chiffre3d)
                            calcul34_5.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul34_5.chiffre3.Text = CStr(chiffre1g)
                            calcul34_5.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul34_5.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses chiffre4h and chiffre1b, gated by trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul34_5.chiffre5.Text = CStr(chiffre4h)
                        calcul34_5.chiffre6.Text = CStr(chiffre1b)
                        calcul34_5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul34_5.chiffre5.Text = CStr(chiffre4h)
                            calcul34_5.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul34_5.chiffre5.Text = CStr(chiffre1b)
                            calcul34_5.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul34_5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul34_5.chiffre5.Text = CStr(chiffre4h)
                            calcul34_5.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul34_5.chiffre5.Text = CStr(chiffre1b)
                            calcul34_5.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul34_5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul34_5.chiffre5.Text = CStr(chiffre4h)
                            calcul34_5.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul34_5.chiffre5.Text = CStr(chiffre1b)
                            calcul34_5.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul34_5.signe3.Text = ":"
                    End If
                End If

                ' Unfilled rows get "/" and disabled result boxes, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul34_5.chiffre3.Text = "/"
                    calcul34_5.chiffre4.Text = "/"
                    calcul34_5.resultat2.Text = "/"
                    calcul34_5.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul34_5.chiffre5.Text = "/"
                    calcul34_5.chiffre6.Text = "/"
                    calcul34_5.resultat3.Text = "/"
                    calcul34_5.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul34_5.total.Text = "/"
                    calcul34_5.total.Enabled = False
                End If

                ' Multiplier labels are filled as in the other attempts, only for rows filled
                ' here.
                If chiffremultiple = 1 Then
                    calcul34_5.m1.Text = CStr(nombrechiffre) + " x"
                    calcul34_5.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul34_5.m3.Text = CStr(nombrechiffre) + " x"
                        calcul34_5.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calcul34_5.m5.Text = CStr(nombrechiffre) + " x"
                        calcul34_5.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' A release counts as one placed tile when any attempt snapped it. The early exits above
        ' skip this line, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
        ' No attempt found an anchor in range, so the tile goes back to triangle34_2's
        ' coordinates. Enabled is not touched here, since no snap in this release disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_5.Top = triangle34_2.Top
            triangle34_5.Left = triangle34_2.Left
        End If
    End Sub

End Class
