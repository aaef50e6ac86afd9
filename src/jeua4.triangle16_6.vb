' Decides where the tile triangle16_6 lands on Panel1 when the mouse is released, and builds the
' arithmetic exercise that a successful landing produces. The handler scans the disabled
' odd-suffixed controls (triangle1_1 to triangle61_5) for an anchor within ten pixels of a target
' spot. It reads each touching side's colour through couleur1 and couleur_triangle, and each
' side's number through chiffre and chiffrage. Once the tile is anchored, it checks the two other
' sides against neighbours at exact positions, then rejects the drop if an even-suffixed disabled
' control already sits on the same spot. The numbers gathered in form-level fields are paired with
' this tile's own fixed numbers and written into a new calculseul window, and compteurtriangle is
' raised. Rejections found during the scans put the tile back at triangle16_1's position and
' return at once, so nothing later in the method runs.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Handles the end of a drag of triangle16_6. It swaps the tile's orientation on a right click
    ''' and ends the drag on a left click. On a left click it then tries three placements in a fixed
    ''' order: to the right of a placed tile, to its left, or below it. A snap that matches colours
    ''' opens a calculation window and counts one move. Any mismatch or overlap sends the tile back
    ''' to triangle16_1's position without counting a move.
    ''' </summary>
    Private Sub triangle16_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_6.MouseUpEvent
        ' The right button swaps this tile for triangle16_1. The handler leaves here, so a right
        ' click does not go on to the placement checks below.
        If e.button = 2 Then
            ' Hiding this control and showing triangle16_1 in front is the whole orientation swap;
            ' triangle16_1's position is also the home spot that every rejected drop below returns
            ' to.
            triangle16_6.Visible = False
            triangle16_1.Visible = True
            triangle16_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button code other than 1 or 2 skips this test
        ' and still runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags live at form level and keep their values between calls, so they must be
        ' cleared on each drop. trgN marks that placement N found an anchor; trdN and trhN mark
        ' that its two further side checks found a matching neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this tile's own g, d and h sides. Each calculation row pairs one of
        ' them with the number read for the touching side of a neighbour, e.g. the anchor's
        ' chiffre2d against chiffre1g = 2 in the first placement.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 8

        ' First placement: look for an anchor to the left of the drop, so the tile lands on its
        ' right. Only names ending in _1, _3 or _5 are tried (b = 1, 3, 5) for a from 1 to 61,
        ' which gives up to 183 names, each compared against a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' triangle is a form-level string reused by the later scans; for a = 7 and b = 3
                ' it holds triangle7_3.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name() = triangle Then
                        ' A disabled control counts as a tile already fixed on the board. The Top
                        ' test accepts only drops higher than socle1.Top minus one tile height:
                        ' with socle1.Top = 400 and a height of 53, the tile's Top must be less
                        ' than 347. This limit applies only to the anchor scans, not to the
                        ' neighbour checks.
                        If ctrl.Enabled = False And triangle16_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter prefix, so triangle7_3
                            ' yields coul7_3d. couleur_triangle is then called, and couleur is
                            ' read afterwards as the colour of the anchor's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ten pixels each way around (ctrl.Left + 30,
                            ' ctrl.Top). Example: an anchor at Left 100, Top 200 and a drop at
                            ' Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5, both
                            ' inside, so the tile snaps. A drop at Left 141 gives 11 and is
                            ' ignored.
                            If (triangle16_6.Top - ctrl.Top <= 10 And triangle16_6.Top - ctrl.Top >= -10) And (triangle16_6.Left - (ctrl.Left + 30) <= 10 And triangle16_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' The d side must show 2 or 4. Colour 4 passes every side test in
                                ' this handler: 1 or 4 for g, 2 or 4 for d, 3 or 4 for b.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is given the same coulN_Md name, and its result is
                                    ' read from chiffred into chiffre2d, the left-hand number of
                                    ' the first calculation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is moved exactly onto the grid spot. The neighbour
                                    ' checks below depend on this, because they compare positions
                                    ' with = and no tolerance. Disabling the tile gives it the
                                    ' same placed mark that the scans look for on other tiles.
                                    triangle16_6.Top = ctrl.Top
                                    triangle16_6.Left = ctrl.Left + 30
                                    triangle16_6.Enabled = False
                                    ' The scan does not stop after a snap. A later anchor within
                                    ' ten pixels of the tile's new position can therefore snap it
                                    ' again, and that anchor's number replaces chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on any anchor in range ends the whole drop
                                    ' here. The tile goes home, and neither the left nor the below
                                    ' placement is tried.
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbour check for the first placement: a placed tile exactly 30 pixels further
        ' right at the same Top must show 1 or 4 on its g side, which is paired with this tile's d
        ' number.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name() = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the snap above set Left and
                                ' Top to the anchor's grid values. A tile one pixel off is neither
                                ' paired nor rejected.
                                If (triangle16_6.Left + 30) = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculation row, against
                                        ' chiffre1d = 5.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On this path the snap has already disabled the tile, so
                                        ' it is re-enabled as well as sent home. The early exit
                                        ' also means the move counter at the end is not reached.
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Above-neighbour check: a placed tile exactly 53 pixels higher, with the same Left, must
        ' show 3 or 4 on its b side. Its number goes to chiffre4b for the third row, against
        ' chiffre1h = 8.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name() = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with the tile snapped to Top 253, Left 130, this
                                ' matches a placed tile at Top 200, Left 130.
                                If (triangle16_6.Top - 53) = ctrl3.Top And triangle16_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rejection as the right-neighbour mismatch: the tile
                                        ' is re-enabled, sent home, and the drop is neither
                                        ' completed nor counted.
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '-------------------------------------------guetter triangle16_6 ---> triangle16_1
        For h = 1 To 61
            ' Occupancy check over the even-suffixed names (_2, _4, _6). It runs whether or not
            ' the first placement anchored, and it compares exact positions only.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name() = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile matching itself: triangle16_6 is inside
                            ' the scanned range and is disabled after a snap. Any other disabled
                            ' control on the same spot sends the tile home re-enabled and exits,
                            ' so no window opens and no move is counted, even when every colour
                            ' matched.
                            If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                triangle16_6.Enabled = True
                                triangle16_6.Top = triangle16_1.Top
                                triangle16_6.Left = triangle16_1.Left
                                triangle16_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise for the first placement. The window is shown before its fields are
        ' filled and is held only in this local variable, so the handler does nothing more with it
        ' after setting the texts.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign used on every row: 1 is +, 2 is -, 3 is x, 4 is :. For any
            ' other value this handler sets neither the numbers nor the sign of that row.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the operand that compares greater goes first. Example:
                    ' chiffre2d = 7 against chiffre1g = 2 shows 7 - 2, while chiffre2d = 1 shows 2
                    ' - 1.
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
                        ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) is always 1
                        ' or 2 because Rnd returns a value from 0 up to but not including 1; Rnd =
                        ' 0.73 gives Int(2.46) = 2. The factor order is therefore a coin toss.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                            ' Division uses the same ordering as subtraction, so the greater
                            ' operand is written as the dividend.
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
            ' The second row is filled only when the right neighbour matched, and it pairs
            ' chiffre3g with chiffre1d under the same operation rules.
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
                            ' Each row draws its own coin toss, so the three rows of one exercise
                            ' can have different factor orders.
                            mul = Int((2 * Rnd()) + 1)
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
            ' The third row is filled only when the tile above matched, and it pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row whose neighbour was not found is blanked with / and its result box is
            ' disabled, so it takes no input.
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
            ' With only the first row in use there is nothing to add up, so the total box is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each number label of a filled row gets nombrechiffre
            ' followed by " x"; for example, nombrechiffre = 10 shows "10 x". Rows left unfilled
            ' keep their m labels unchanged.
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
        ' Second placement, tried only when the first found no anchor. The tile lands 30 pixels
        ' left of an anchor whose g side must show 1 or 4, and the anchor's number becomes
        ' chiffre2g, paired with chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name() = triangle Then
                            If ctrl.Enabled = False And triangle16_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ten-pixel window, now centred on ctrl.Left - 30. An anchor
                                ' at Left 100 accepts drops from Left 60 to 80 and snaps the tile
                                ' to 70.
                                If (triangle16_6.Top - ctrl.Top <= 10 And triangle16_6.Top - ctrl.Top >= -10) And (triangle16_6.Left - (ctrl.Left - 30) <= 10 And triangle16_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' For a name ending in g, chiffrage's result is read from
                                        ' chiffreg rather than chiffred.
                                        chiffre2g = chiffreg
                                        triangle16_6.Top = ctrl.Top
                                        triangle16_6.Left = ctrl.Left - 30
                                        triangle16_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        ' As in the first scan, a mismatch ends the drop before
                                        ' the below placement is tried.
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Further-left neighbour: a tile exactly 30 pixels left of the snapped tile must show
            ' 2 or 4 on its d side. Its number, chiffre3d, is later paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name() = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle16_6.Left - 30) = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same above-neighbour check as in the first placement. It fills chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name() = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle16_6.Top - 53) = ctrl3.Top And triangle16_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '-------------------------------------------guetter triangle16_6 ---> triangle16_1
            For h = 1 To 61
                ' Occupancy check repeated for this placement, with the same self-exclusion and
                ' the same early return.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name() = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                    triangle16_6.Enabled = True
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    triangle16_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise rows for the second placement: chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2g = 3 against chiffre1d = 5 shows 5 - 3.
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
                            mul = Int((2 * Rnd()) + 1)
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
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            ' Here the second row compares chiffre3d with chiffre1g = 2, so
                            ' chiffre3d = 2 is not greater and the row shows 2 - 2 with chiffre1g
                            ' first.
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
                                mul = Int((2 * Rnd()) + 1)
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
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul.chiffre5.Text = chiffre4b
                                        calcul.chiffre6.Text = chiffre1h
                                    Else
                                        calcul.chiffre5.Text = chiffre1h
                                        calcul.chiffre6.Text = chiffre4b
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Blanking and disabling of unused rows follows the same rules as in the first
                ' placement, driven by trd2 and trh2.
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
        ' Third placement, tried only when both side placements failed. The tile lands 53 pixels
        ' below an anchor whose b side must show 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name() = triangle Then
                            If ctrl.Enabled = False And triangle16_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is ten pixels around (ctrl.Left, ctrl.Top + 53). An
                                ' anchor at Top 200 accepts a drop Top from 243 to 263 and snaps
                                ' the tile to 253.
                                If triangle16_6.Top - ctrl.Top - 53 <= 10 And triangle16_6.Top - ctrl.Top - 53 >= -10 And (triangle16_6.Left - ctrl.Left <= 10 And triangle16_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b takes the anchor's b-side number for the first
                                        ' row, against chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle16_6.Top = ctrl.Top + 53
                                        triangle16_6.Left = ctrl.Left
                                        triangle16_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour at exactly Left - 30 must show 2 or 4 on its d side, giving chiffre3d
            ' for row two against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name() = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle16_6.Left - 30) = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour at exactly Left + 30 must show 1 or 4 on its g side. In this
            ' placement the trh3 flag and chiffre4g carry the right-hand side, so row three holds
            ' a side neighbour rather than a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name() = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle16_6.Left + 30) = ctrl3.Left And triangle16_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '-------------------------------------------guetter triangle16_6 ---> triangle16_1
            For h = 1 To 61
                ' Occupancy check for the third placement, identical to the two before it.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name() = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                    triangle16_6.Enabled = True
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    triangle16_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise rows for the third placement: chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2b
                                calcul.chiffre2.Text = chiffre1h
                            Else
                                calcul.chiffre1.Text = chiffre1h
                                calcul.chiffre2.Text = chiffre2b
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul.chiffre1.Text = chiffre2b
                                    calcul.chiffre2.Text = chiffre1h
                                Else
                                    calcul.chiffre1.Text = chiffre1h
                                    calcul.chiffre2.Text = chiffre2b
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
                                mul = Int((2 * Rnd()) + 1)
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
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4g
                                    calcul.chiffre6.Text = chiffre1d
                                Else
                                    calcul.chiffre5.Text = chiffre1d
                                    calcul.chiffre6.Text = chiffre4g
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul.chiffre5.Text = chiffre4g
                                        calcul.chiffre6.Text = chiffre1d
                                    Else
                                        calcul.chiffre5.Text = chiffre1d
                                        calcul.chiffre6.Text = chiffre4g
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unused rows are blanked and disabled from trd3 and trh3, as in the other
                ' placements.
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

        ' Reached with no flag set when every anchor scan found nothing in range, for example a
        ' drop above none of the tiles or below the socle1 limit. The tile goes home and stays
        ' enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_6.Top = triangle16_1.Top
            triangle16_6.Left = triangle16_1.Left
        End If
        ' Reached only when a placement anchored and no rejection exited early, so each accepted
        ' drop adds exactly one to compteurtriangle, which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
