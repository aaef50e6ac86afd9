' Handles the release of the mouse on the tile triangle34_4. A right click swaps it for
' triangle34_5. A left release tries to attach the tile to an already placed (disabled)
' odd-numbered tile in Panel1: first just to the right of it, then just to the left, then just
' below. Every edge match is decided by couleur_triangle and read by chiffrage, which work only
' through the shared fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreb. An accepted
' drop checks the tile's other edges against exact neighbours and rules out overlap with placed
' even-numbered tiles. It then opens a calculseul form with one to three exercises built from
' paired edge numbers and operation, and increments the counter. A rejected drop sends the tile
' back to triangle34_1's position.
Partial Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every early Exit Sub leaves compteurtriangle untouched and opens no calculseul form, so only
    ''' a run that reaches the end with trg1, trg2 or trg3 set counts as a placement. The left and
    ''' below attempts run only while the earlier flags are still 0, so at most one of trg1, trg2
    ''' and trg3 is 1 after any release.
    ''' </summary>
    Private Sub triangle34_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_4.MouseUpEvent
        ' The right button swaps this tile for triangle34_5 and brings it to the front. The
        ' placement checks below do not run for triangle34_4.
        If (e.button = 2) Then
            ' Leaving here also skips the flag reset further down, so trg1 through trh3 keep the
            ' values from the previous left release.
            triangle34_4.Visible = False
            triangle34_5.Visible = True
            triangle34_5.BringToFront()
            Exit Sub
        End If

        If (e.button = 1) Then
            ' Only button 1 clears _mouseDown. A button value other than 1 or 2 still falls
            ' through to the placement checks below.
            _mouseDown = False
        End If
        'affectation initiale
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge numbers: 3 for g, 8 for d and 2 for h. Each is paired
        ' with the number on the touching edge of a neighbour when the exercises are written into
        ' calculseul.
        chiffre1g = 3
        chiffre1d = 8
        chiffre1h = 2


        ' premiere verification
        For a = 1 To 61
            ' Builds the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only, and
            ' looks each one up by walking every control in Panel1. This tile's suffix 4 is even,
            ' so it never matches itself in these odd scans.
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The height test allows a snap
                        ' only when the drop is above the base line. For example, if socle1.Top
                        ' were 400 and triangle1_1.Height 53, the tile's Top would have to be
                        ' below 347.
                        If ctrl.enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_3 gives coul12_3d. The trailing letter selects which edge
                            ' of the neighbour couleur_triangle looks at, and the result is read
                            ' back from couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels in each direction of the spot 30 px
                            ' to the right of ctrl, at the same height. Example: ctrl at Left 100,
                            ' Top 200 and the tile released at Left 137, Top 195 gives 137 - 130 =
                            ' 7 and 195 - 200 = -5. Both are in range, so the tile snaps to Left
                            ' 130, Top 200.
                            If triangle34_4.top - ctrl.top <= 10 And triangle34_4.top - ctrl.top >= -10 And triangle34_4.left - (ctrl.left + 30) <= 10 And triangle34_4.left - (ctrl.left + 30) >= -10 Then
                                ' The neighbour's d edge must have colour 3 or 4. A tile in the
                                ' right position with any other colour rejects the whole drop at
                                ' once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffrage reads the name in chiffre and leaves the
                                    ' neighbour's edge number in chiffred. It is kept in
                                    ' chiffre2d, the first operand of exercise row 1.
                                    chiffre2d = chiffred
                                    triangle34_4.Top = ctrl.top
                                    triangle34_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same state the scans
                                    ' use to recognise neighbours. The loop does not stop after a
                                    ' match, so later names are compared against the snapped
                                    ' position, and a later match would replace chiffre2d.
                                    triangle34_4.enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the tile returns to triangle34_1's coordinates
                                    ' and no flag is set, so the drop counts as nothing.
                                    triangle34_4.top = triangle34_1.Top
                                    triangle34_4.left = triangle34_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        If trg1 = 1 Then
            ' After the snap the coordinates are exact, so this follow-up scan tests equality
            ' instead of the ±10 tolerance. It looks for a placed tile exactly 30 px further right
            ' and reads that tile's g edge.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle34_4.Left + 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                    ' The right-hand neighbour's g edge must be colour 1 or 4. On
                                    ' a mismatch the snap is fully undone, and the tile is
                                    ' re-enabled because the first scan had already disabled it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of exercise row 2,
                                        ' paired with chiffre1d, and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle34_4.top = triangle34_1.Top
                                        triangle34_4.left = triangle34_1.Left
                                        triangle34_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Looks for the tile directly above: same Left and a Top 53 px
                                ' smaller. For example, this tile at Top 253 matches a placed tile
                                ' at Top 200. That tile's b edge must be colour 2 or 4.
                                If triangle34_4.Top - 53 = ctrl3.Top And triangle34_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b feeds exercise row 3 together with chiffre1h,
                                        ' and trh1 switches that row on.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle34_4.top = triangle34_1.Top
                                        triangle34_4.left = triangle34_1.Left
                                        triangle34_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 are scanned separately and without any colour test. Any
            ' placed even tile at exactly the same Top and Left counts as an overlap. The name
            ' test excludes this tile, which may already be disabled by the snap.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.enabled = False Then
                            If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then
                                ' On overlap the tile is re-enabled and sent back. This scan runs
                                ' even when trg1 is 0, and its Exit Sub then also prevents the
                                ' left and below attempts further down.
                                triangle34_4.enabled = True
                                triangle34_4.top = triangle34_1.Top
                                triangle34_4.left = triangle34_1.Left
                                triangle34_4.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If
                Next

            Next
        Next
        If trg1 = 1 Then

            ' Only a snap to the right of a placed tile gets here. A new calculseul form is
            ' created and shown, and its labels are filled after Show. calc is local to this
            ' block.
            Dim calc As New calculseul
            calc.Show()
            ' operation selects the exercise type and its sign: 1 gives "+", 2 "-", 3 "x" and 4
            ' ":". Any other value leaves row 1's numbers and sign as the form itself sets them.
            If operation = 1 Then
                ' For addition the order is fixed: the neighbour's number first, then this tile's
                ' own number.
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. chiffre2d 5 and chiffre1g 3 give 5 -
                ' 3. When the two are equal the else branch runs, which shows the same pair either
                ' way.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2, each with equal chance. The result decides which operand the product shows
                ' first. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division also orders the pair by size, so the first number shown is never
                ' smaller than the second.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"

            End If

            If trd1 = 1 Then

                ' Row 2 applies the same four rules to the right-hand neighbour's chiffre3g and
                ' this tile's chiffre1d.
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d

                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre3g 2 and chiffre1d 8, the else branch shows 8 then 2.
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' A separate draw is made for this row, so rows 1 and 2 may order their
                    ' factors differently.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If

            End If
            If trh1 = 1 Then

                ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h under the same rules.
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b

                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Independent draw for row 3's factor order.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b

                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour is filled with "/" and its result box is disabled, so it
            ' takes no input.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent, so a single exercise
            ' has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of row 1 show nombrechiffre followed by "
            ' x", for example "4 x" when nombrechiffre is 4. Rows 2 and 3 get the same text only
            ' when they are active.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'Verificaion gauche png_gauche
        If trg1 = 0 Then
            ' Reached only when no right-side snap happened. The same odd-tile scan now tries to
            ' put this tile just to the left of a placed tile.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the neighbour's g edge is read, because this tile's d
                                ' side is the one that touches it.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The target is 30 px left of ctrl. With ctrl at Left 100 and Top
                                ' 200, a drop between Left 60 and 80 and Top 190 to 210 snaps to
                                ' Left 70, Top 200.
                                If triangle34_4.top - ctrl.top <= 10 And triangle34_4.top - ctrl.top >= -10 And triangle34_4.left - (ctrl.left - 30) <= 10 And triangle34_4.left - (ctrl.left - 30) >= -10 Then
                                    ' The neighbour's g edge must be colour 1 or 4. Otherwise the
                                    ' tile goes back without any flag set.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle34_4.Top = ctrl.top
                                        triangle34_4.Left = ctrl.Left - 30
                                        triangle34_4.enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle34_4.top = triangle34_1.Top
                                        triangle34_4.left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            If trg2 = 1 Then
                ' Now looks for a placed tile exactly 30 px to the left of the snapped position.
                ' Its d edge (colour 3 or 4) supplies chiffre3d for row 2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle34_4.Left - 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle34_4.top = triangle34_1.Top
                                            triangle34_4.left = triangle34_1.Left
                                            ' Re-enabling is required here because the snap above
                                            ' already disabled the tile.
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' Same upper-neighbour test as in the right-side attempt. It
                                    ' writes the shared chiffre4b and sets trh2.
                                    If triangle34_4.Top - 53 = ctrl3.Top And triangle34_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle34_4.top = triangle34_1.Top
                                            triangle34_4.left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Overlap check on the possibly moved position. The earlier even-tile scan only saw
            ' the tile where it was dropped, because trg1 was 0 and no snap had moved it.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then

                                    triangle34_4.enabled = True
                                    triangle34_4.top = triangle34_1.Top
                                    triangle34_4.left = triangle34_1.Left
                                    triangle34_4.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next

                Next
            Next
            If trg2 = 1 Then
                ' In this form, row 1 pairs chiffre2g (the tile to the right) with chiffre1d, and
                ' row 2 pairs chiffre3d (the tile to the left) with chiffre1g. Row 3 is built as
                ' before.
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d

                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division order each pair by size, as in the right-side form.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Random factor order for the product, drawn as in the right-side form.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If
                    calc.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g

                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example: chiffre3d 7 and chiffre1g 3 show 7 - 3.
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If

                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If
                        calc.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h

                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' The upper neighbour's number is compared with chiffre1h, the same pair
                        ' as in the right-side form.
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h

                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b


                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h

                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b

                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h

                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b


                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Rows with no matching neighbour are blanked and locked, as in the right-side
                ' form.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The multiplier labels follow the same per-row rule as before.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        'verification bas png_bas
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, made only when both side snaps failed: this tile placed directly
            ' under a placed odd tile.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The neighbour's b edge is read, because this tile's h side meets
                                ' it.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Subtracting 53 measures how far the drop is from the spot under
                                ' ctrl. With ctrl at Top 200, a drop at Top 258 gives 258 - 200 -
                                ' 53 = 5, which is in range, so the tile snaps to Top 253 and
                                ' ctrl's Left.
                                If triangle34_4.top - ctrl.top - 53 <= 10 And triangle34_4.top - ctrl.top - 53 >= -10 And triangle34_4.left - (ctrl.left) <= 10 And triangle34_4.left - (ctrl.left) >= -10 Then
                                    ' The b edge must be colour 2 or 4. Any other colour rejects
                                    ' the drop without re-enabling, as in the other first scans.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle34_4.Top = ctrl.Top + 53
                                        triangle34_4.Left = ctrl.left

                                        triangle34_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_4.top = triangle34_1.Top
                                        triangle34_4.left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' From the snapped position under ctrl, looks for a placed
                                    ' tile exactly 30 px to the left. Its d edge (colour 3 or 4)
                                    ' supplies chiffre3d for row 2.
                                    If triangle34_4.Left - 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_4.top = triangle34_1.Top
                                            triangle34_4.left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Then looks for a tile exactly 30 px to the right. Its g edge
                                    ' (colour 1 or 4) supplies chiffre4g, which goes to row 3 in
                                    ' this attempt rather than the upper-edge value.
                                    If triangle34_4.Left + 30 = ctrl3.Left And triangle34_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle34_4.top = triangle34_1.Top
                                            triangle34_4.left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Final overlap check with even tiles for the position reached by the below attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then


                                    triangle34_4.enabled = True
                                    triangle34_4.top = triangle34_1.Top
                                    triangle34_4.left = triangle34_1.Left
                                    triangle34_4.Enabled = True
                                    Exit Sub


                                End If

                            End If
                        End If
                    Next

                Next
            Next

            ' Row 1 of this form pairs chiffre2b with chiffre1h. Row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then


                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h

                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2b 1 and chiffre1h 2 take the else branch and show 2 - 1.
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h

                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b


                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Random order for the product, as in the other forms.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h

                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b

                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h

                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b


                    End If
                    calc.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g

                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Same size ordering for row 2 as in the left-side form.
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d


                        End If

                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d


                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d


                        End If
                        calc.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        ' Row 3 here compares against chiffre1d (8), unlike the other two forms,
                        ' where row 3 uses chiffre1h.
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d

                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d

                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d

                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        ' Division row ordered by size: chiffre4g 4 against chiffre1d 8 shows 8 :
                        ' 4.
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d

                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g


                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' Rows with no matching neighbour are blanked and their result boxes locked.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' Multiplier labels set per active row, as before.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No snap happened in any attempt, so the tile returns to triangle34_1's position. This
        ' also happens when the tile was dropped at or below the socle1 limit, because the three
        ' first scans then skip every candidate.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_4.top = triangle34_1.Top
            triangle34_4.left = triangle34_1.Left
        End If

        ' Only one flag can be 1 here, so each accepted placement adds exactly one to
        ' compteurtriangle, which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
