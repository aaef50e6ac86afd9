' Handles the mouse release of one draggable triangle piece on Panel1 and decides whether it snaps
' beside a piece already placed there. Placed pieces are recognised by Enabled = False. A
' successful snap also disables this piece, so later drops can use it as an anchor. The handler
' shares form-level fields with the helpers couleur_triangle and chiffrage: couleur1 must be set
' before couleur_triangle is called, and couleur is read after it; chiffre must be set before
' chiffrage is called, and the matching chiffred, chiffreg or chiffreb is read right after it.
' Neighbour values are collected into flags and chiffre fields, then copied into a new calculseul
' sheet. Any rejected drop moves the piece to triangle29_1's coordinates.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Handles the release of piece triangle29_6. A right click swaps it for triangle29_1. Any
    ''' other release then tries to snap the piece against a placed piece. Three anchor cases are
    ''' tried in a fixed order: an anchor on its left, on its right, then above it. The first one
    ''' found opens a calculation sheet and counts the piece. The rest of the handler does not run
    ''' after a right release.
    ''' </summary>
    Private Sub triangle29_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_6.MouseUpEvent
        ' Button 2 is the right button in this control's event arguments. BringToFront keeps
        ' triangle29_1 from being drawn under overlapping pieces in Panel1. Exit Sub means no flag
        ' or counter changes on this path.
        If e.button = 2 Then
            triangle29_6.Visible = False
            triangle29_1.Visible = True
            triangle29_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Other non-right buttons still run all the snap
        ' logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If




        ' Each flag is 0 or 1. trg1, trg2 and trg3 mark which anchor case snapped. The trd and trh
        ' flags mark extra neighbours found in that case. Every later decision reads only these
        ' flags, so they must start at 0 on each release, or an earlier drop would open a sheet or
        ' skip a case.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this piece's own fixed numbers. In every case they are paired the same way on
        ' the sheet: chiffre1g with a neighbour's d value, chiffre1d with a g value, and chiffre1h
        ' with a b value.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 3
        ' Builds the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5. For each name
        ' it walks all Panel1 controls to find the control with that name, so the work grows as
        ' 183 times the control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces can be anchors. The height guard means a drop whose
                        ' Top is not above socle1.Top minus one piece height never snaps here and
                        ' ends in the reset at the end of the handler.
                        If ctrl.Enabled = False And triangle29_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle29_1 gives "29_1" and couleur1 becomes "coul29_1d". The
                            ' length 12 is only an upper bound. The "d" suffix selects the anchor
                            ' side that faces this piece in this case.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Tolerance is ±10 px on both axes around a target 30 px right of the
                            ' anchor at the same Top. Example: anchor Left 200 and Top 100, drop
                            ' at Left 236 and Top 95. The offsets are 236-230=6 and 95-100=-5, so
                            ' the piece snaps to Left 230, Top 100.
                            If triangle29_6.Top - ctrl.Top <= 10 And triangle29_6.Top - ctrl.Top >= -10 And (triangle29_6.Left - (ctrl.Left + 30) <= 10 And triangle29_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' In this case only couleur 2 or 4 accepts the anchor. Case two
                                ' uses 1 or 4 and case three uses 3 or 4, so the value 4 is
                                ' accepted on every side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    ' chiffrage is called with chiffre already set to the same key
                                    ' as couleur1. Its chiffred result is copied at once, because
                                    ' the next chiffrage call may replace it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Aligning exactly to the anchor is required because the later
                                    ' neighbour tests use exact equality with no tolerance.
                                    ' Disabling the piece marks it as placed for future drops.
                                    triangle29_6.Top = ctrl.Top
                                    triangle29_6.Left = ctrl.Left + 30
                                    triangle29_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch ends the drop with no sheet and no counter
                                    ' change. Enabled is not touched in this branch, because this
                                    ' branch itself never disabled the piece.
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' The second neighbour is searched only after a snap, because it needs the piece's final
        ' aligned position. The target is a placed piece exactly 30 px to the right at the same
        ' Top. Its "g" side must have couleur 1 or 4.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' This is an exact match. Example: the piece snapped to Left 230
                                ' and Top 100, so the neighbour must sit at Left 260 and Top 100.
                                If triangle29_6.Left + 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()
                                        ' The neighbour's g value is kept for sheet row 2, where
                                        ' it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is set back to True because the snap at the
                                        ' first scan disabled the piece. Without this, a rejected
                                        ' piece would stay disabled and act as an anchor for later
                                        ' drops.
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        triangle29_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If
        ' The third neighbour must sit exactly 53 px higher (smaller Top) at the same Left, with
        ' couleur 3 or 4 on its "b" side. Example: the piece is at Top 100, so the neighbour must
        ' be at Top 47.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle29_6.Top - 53 = ctrl3.Top And triangle29_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                        chiffrage()
                                        ' The b value feeds sheet row 3, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        triangle29_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If
        ' Overlap check over placed pieces with even suffixes 2, 4 and 6. Any of them sitting at
        ' exactly the same Top and Left undoes the drop. The name test is needed because this
        ' piece is itself an even-suffix control and is disabled after a snap, so it would always
        ' match itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This check runs after the neighbour searches, so an overlap throws
                            ' away the values just collected. The piece is re-enabled before it
                            ' moves back.
                            If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                triangle29_6.Enabled = True
                                triangle29_6.Top = triangle29_1.Top
                                triangle29_6.Left = triangle29_1.Left
                                triangle29_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' A sheet is opened only when the first case snapped. The calculseul form is shown without
        ' waiting, so the rest of this block fills its fields while it is already visible.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Row 1 pairs the anchor's chiffre2d with chiffre1g. Any other operation value leaves
            ' row 1 unfilled.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. Example: chiffre2d 5 and chiffre1g 7
                ' give 7 - 5. Equal values go through Else, which puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the timer. Rnd returns a value in [0,1), so
                ' Int(2*Rnd()+1) is 1 or 2. Example: Rnd 0.3 gives 1.6, which becomes 1; Rnd 0.8
                ' gives 2.6, which becomes 2. Only multiplication randomises operand order.
                Randomize()
                mul = Int(2 * Rnd() + 1)


                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so for example
                ' chiffre2d 3 against chiffre1g 7 shows 7 : 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the neighbour to the right was found. Otherwise the block
            ' at the end of this case shows "/" placeholders.
            If trd1 = 1 Then


                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Same larger-first rule, applied to chiffre3g and chiffre1d. Ties put
                    ' chiffre1d first.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the value from the piece 53 px above, chiffre4b, with chiffre1h. It is
            ' filled only when that neighbour matched.
            If trh1 = 1 Then


                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" and have their result box disabled so no answer can
            ' be typed there.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, so a one-row sheet
            ' has no total.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets a prefix built
            ' from nombrechiffre. Example: nombrechiffre 3 gives "3 x". Labels m3 to m6 are set
            ' only for rows that have values.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The second case is tried only when the first did not snap. The target is 30 px left of
        ' an anchor at the same Top. The anchor's "g" side must have couleur 1 or 4, and its value
        ' goes to chiffre2g.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: anchor Left 200 and Top 100 give a target Left of 170.
                                ' A drop at Left 165 and Top 104 is within ±10, so it snaps to
                                ' Left 170, Top 100.
                                If triangle29_6.Top - ctrl.Top <= 10 And triangle29_6.Top - ctrl.Top >= -10 And (triangle29_6.Left - (ctrl.Left - 30) <= 10 And triangle29_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_6.Top = ctrl.Top
                                        triangle29_6.Left = ctrl.Left - 30
                                        triangle29_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' In this case the second neighbour is on the opposite side, exactly 30 px left at the
            ' same Top. Its "d" side must have couleur 2 or 4, and its value is stored in
            ' chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle29_6.Left - 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece was disabled by the snap in this case, so
                                            ' it is re-enabled before it moves back.
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If
            ' The third neighbour test is the same as in the first case: exactly 53 px above at
            ' the same Left, "b" side, couleur 3 or 4. Its value goes to chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle29_6.Top - 53 = ctrl3.Top And triangle29_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' The same overlap check runs again, now against the position produced by the second
            ' case.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                    triangle29_6.Enabled = True
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    triangle29_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Case two sheet rows: chiffre2g is paired with chiffre1d, chiffre3d with chiffre1g,
            ' and chiffre4b with chiffre1h. The sign, ordering and random rules are the same as in
            ' the first sheet.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger value first for subtraction. Ties put chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If


                If trd2 = 1 Then


                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Row 2 compares the left neighbour's d value with chiffre1g. Ties put
                        ' chiffre1g first.
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then


                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" placeholders and disabled result boxes. The total is
                ' disabled only when both extra rows are missing.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If


                ' The operand-label prefix applies only to rows that were filled.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third case is tried only when neither side snapped. The target is 53 px below the
        ' anchor at the same Left, with the anchor's "b" side at couleur 3 or 4. Example: anchor
        ' Top 100 and Left 200, drop at Top 158 and Left 196. The offsets are 158-100-53=5 and -4,
        ' so the piece snaps to Top 153, Left 200.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                If triangle29_6.Top - ctrl.Top - 53 <= 10 And triangle29_6.Top - ctrl.Top - 53 >= -10 And (triangle29_6.Left - ctrl.Left <= 10 And triangle29_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"

                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The +53 offset here mirrors the -53 used in the
                                        ' above-neighbour tests, so a piece snapped below an
                                        ' anchor is found again by the earlier cases'
                                        ' third-neighbour test.
                                        triangle29_6.Top = ctrl.Top + 53

                                        triangle29_6.Left = ctrl.Left
                                        triangle29_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The extra neighbours in this case are both sideways. This one is exactly 30 px left,
            ' "d" side, couleur 2 or 4, and its value goes to chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle29_6.Left - 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If
            ' This is exactly 30 px right, "g" side, couleur 1 or 4, and its value goes to
            ' chiffre4g. In this case row 3 is recorded in trh3, even though the piece is sideways
            ' rather than above.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle29_6.Left + 30 = ctrl3.Left And triangle29_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If
            ' The overlap check runs a third time for the position from the third case.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                    triangle29_6.Enabled = True
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    triangle29_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Case three sheet rows: chiffre2b is paired with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger value first. Ties put chiffre1h first.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If


                If trd3 = 1 Then


                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then


                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' Row 3 compares the right neighbour's g value with chiffre1d. Ties put
                        ' chiffre1d first.
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Same placeholder rules as the other sheets, based on trd3 and trh3.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The operand-label prefix applies to rows 2 and 3 only when their neighbours
                ' matched.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' This is reached with no snap when the drop was below the height guard or not within ±10
        ' px of any valid anchor. The piece was never disabled on these paths, so it stays
        ' draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle29_6.Top = triangle29_1.Top
            triangle29_6.Left = triangle29_1.Left
        End If

        ' This is reached only when no Exit Sub fired. Each case runs only if the earlier ones
        ' failed, so at most one trg flag is 1 and each drop adds exactly one to the count shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
