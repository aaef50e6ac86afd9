' Handles the mouse release on triangle11_2, a piece dropped onto Panel1. The handler tries to
' snap the piece beside an already placed piece (a disabled control named triangleN_M with an odd
' M) in three passes. The first pass tries to the right of a placed piece, the second to its left,
' and the third below it. Each pass only runs if the earlier ones found no match. After a snap,
' the handler looks for placed neighbours on the piece's other two sides and checks the colour
' codes of the touching sides. It then opens a calculseul form that lists one operand pair per
' touching side, using the shared operation, chiffremultiple and nombrechiffre values. A
' mismatched colour or an overlap sends the piece back to triangle11_1's position and leaves
' early, so no form opens in that case.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Each pass follows the same order: snap to an anchor, check the two remaining neighbours,
    ''' reject overlaps, then build the form. Everything it produces goes into class-level fields
    ''' (the tr* flags, the chiffre* values, couleur, chiffre, mul, compteurtriangle) rather than
    ''' locals, so other handlers of the class can see what this drop left behind.
    ''' </summary>
    Private Sub triangle11_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_2.MouseUpEvent

        ' The right button hides this control and brings triangle11_3 to the front. The drop checks
        ' below do not run for this control.
        If e.button = 2 Then

            triangle11_2.Visible = False
            triangle11_3.Visible = True
            triangle11_3.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown; any other button that is not the right one still
        ' falls through to the snapping checks below.
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' The nine flags start at zero on every drop. trgN records that pass N snapped the piece
        ' to an anchor; trdN and trhN record the two extra neighbours found in that pass. The
        ' later passes and the form-building blocks test these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own fixed operand values for its three sides. They are paired
        ' with a neighbour's value: chiffre1g with a neighbour on its left, chiffre1d with one on
        ' its right, chiffre1h with one above or below.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 1

        ' Pass 1 walks every candidate name from triangle1_1 to triangle61_5 with odd suffixes
        ' only, and scans Panel1 for the control with that name. The piece itself ends in _2, so
        ' it is never picked as its own anchor.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' For example, a = 7 and b = 3 build "triangle7_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece. The drop is only considered
                        ' while the piece's Top is above socle1.Top minus the height of
                        ' triangle1_1; below that line no snapping happens in this pass.
                        If ctrl.Enabled = False And triangle11_2.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 strips the "triangle" prefix and keeps the rest.
                            ' For "triangle7_3" this gives "7_3", so couleur1 becomes "coul7_3d",
                            ' with the suffix naming the anchor's touching side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' The test below reads couleur right after this call, so couleur1 has
                            ' to be set before it.
                            couleur_triangle()

                            ' This is a ±10 pixel window around the slot 30 pixels right of the
                            ' anchor. Example: anchor at Top 210, Left 110 and piece at Top 215,
                            ' Left 142; the offsets are 5 and 142 − 140 = 2, both inside the
                            ' window, so the piece snaps to 210, 140.
                            If triangle11_2.Top - ctrl.Top <= 10 And triangle11_2.Top - ctrl.Top >= -10 And triangle11_2.Left - (ctrl.Left + 30) <= 10 And triangle11_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' For a "d" side, only colour codes 2 and 4 are accepted. Across
                                ' the whole handler, code 4 is accepted on every side.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre carries the same key as couleur1. After chiffrage
                                    ' the value for a "d" side is read from chiffred and saved as
                                    ' chiffre2d for the first operand row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle11_2.Top = ctrl.Top
                                    triangle11_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which also makes it
                                    ' visible to the later neighbour and overlap searches that
                                    ' look for disabled controls.
                                    triangle11_2.Enabled = False
                                    trg1 = 1

                                Else

                                    ' A colour mismatch with the anchor puts the piece back at
                                    ' triangle11_1's position and ends the handler, so no form
                                    ' opens and the counter is not raised.
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    Exit Sub

                                End If

                            End If


                        End If
                    End If
                Next
            Next
        Next

        ' Once snapped, the piece sits exactly on the 30 and 53 pixel grid. The neighbour tests
        ' therefore use exact equality instead of the ±10 pixel window.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' This is a placed piece immediately to the right. Example: the
                                ' piece at Left 140 and Top 210 matches a control at Left 170 and
                                ' Top 210, and that control's "g" side is the one read.
                                If triangle11_2.Left + 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                    ' The right neighbour's "g" side accepts codes 3 or 4. Its
                                    ' value goes to chiffre3g and is paired later with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here also re-enables the piece, undoing the
                                        ' lock set when it snapped to the anchor.
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        triangle11_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' This looks for a placed piece exactly 53 pixels above. That neighbour's "b" side must
        ' carry code 1 or 4, and its value becomes chiffre4b, paired with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: the piece at Top 263, Left 140 matches a placed control
                                ' at Top 210, Left 140.
                                If triangle11_2.Top - 53 = ctrl3.Top And triangle11_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        triangle11_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If

                    Next

                Next
            Next
        End If


        ' This overlap check scans the even-suffixed names (_2, _4, _6), the same family as this
        ' piece. If any other disabled one occupies exactly the same Top and Left, the drop is
        ' refused. The name test keeps the piece from matching itself.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                triangle11_2.Enabled = True
                                triangle11_2.Top = triangle11_1.Top
                                triangle11_2.Left = triangle11_1.Left
                                triangle11_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next

        Next

        ' A new calculseul form is shown for each successful snap. Its first row always holds the
        ' anchor pair; rows two and three are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            calcul.Show()

            ' operation selects the sign shown: 1 "+", 2 "-", 3 "x", 4 ":". Any other value leaves
            ' row one without operands or sign.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-", whichever value compares greater is written first. Example: chiffre2d 3
                ' against chiffre1g 5 shows 5 − 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. This picks one
                ' of the two operand orders for "x" at random.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' The ":" row uses the same greater-first ordering as "-".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' Row two holds the right neighbour's "g" value against chiffre1d, with the same
            ' per-operation ordering rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then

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

            ' Row three holds the above neighbour's "b" value against chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then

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
            ' Rows without a neighbour are filled with "/" and their result box is disabled, so
            ' only rows that have a pair can be answered.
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
            ' The total box is disabled only when row one is the sole pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of every filled row gets nombrechiffre
            ' followed by " x".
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

        ' Pass 2 runs only when pass 1 did not snap. It tries the slot 30 pixels left of a placed
        ' piece, using that piece's "g" side.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Same height limit as pass 1. The colour key now ends in "g" because
                            ' the anchor's left side touches the piece.
                            If ctrl.Enabled = False And triangle11_2.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' Example: anchor at Left 170, Top 210 and piece at Left 135, Top
                                ' 205; the offsets are 135 − 140 = −5 and −5, so the piece snaps
                                ' to 210, 140.
                                If triangle11_2.Top - ctrl.Top <= 10 And triangle11_2.Top - ctrl.Top >= -10 And triangle11_2.Left - (ctrl.Left - 30) <= 10 And triangle11_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle11_2.Top = ctrl.Top
                                        triangle11_2.Left = ctrl.Left - 30
                                        triangle11_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this pass and is never
                                        ' cleared in this handler.
                                        gauche = 1

                                    Else

                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        Exit Sub

                                    End If

                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' In this layout the anchor is on the right, so the piece's remaining side neighbour
            ' is on its left. That neighbour's "d" side (codes 2 or 4) gives chiffre3d, paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: the piece at Left 140 matches a placed control at
                                    ' Left 110 on the same Top.
                                    If triangle11_2.Left - 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The above-neighbour check is identical to pass 1 and writes the shared chiffre4b
            ' field.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle11_2.Top - 53 = ctrl3.Top And triangle11_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for this pass, with the same rules as in pass 1.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                    triangle11_2.Enabled = True
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    triangle11_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' The form layout for pass 2: row one is the anchor's "g" value against chiffre1d, row
            ' two the left neighbour against chiffre1g, row three the above neighbour against
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"
                End If

                ' Row two uses chiffre3d and chiffre1g under the same per-operation ordering.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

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

                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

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
                ' Missing rows and the total are marked "/" and disabled exactly as in pass 1,
                ' keyed on trd2 and trh2.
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

        ' Pass 3 runs only if neither side snap matched. It tries the slot directly below a placed
        ' piece, using that piece's "b" side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle11_2.Top < (socle1.Top - triangle1_1.Height) Then


                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' This is a ±10 pixel window around a spot 53 pixels below the
                                ' anchor. Example: anchor at Top 210, Left 140 and piece at Top
                                ' 270, Left 146; 270 − 210 − 53 = 7 and 146 − 140 = 6, so the
                                ' piece snaps to 263, 140.
                                If triangle11_2.Top - ctrl.Top - 53 <= 10 And triangle11_2.Top - ctrl.Top - 53 >= -10 And triangle11_2.Left - ctrl.Left <= 10 And triangle11_2.Left - ctrl.Left >= -10 Then

                                    ' The anchor's "b" side accepts codes 1 or 4, and its value
                                    ' becomes chiffre2b, paired with chiffre1h in row one.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle11_2.Top = ctrl.Top + 53
                                        triangle11_2.Left = ctrl.Left
                                        triangle11_2.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        Exit Sub

                                    End If

                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' Below an anchor, both side slots are free, so this looks left first: a placed piece
            ' exactly 30 pixels left gives its "d" value as chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_2.Left - 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Then it looks right: a placed piece exactly 30 pixels right must carry code 3 or 4
            ' on its "g" side. Its value goes to chiffre4g and sets trh3, so row three holds a
            ' side pair in this pass, not a vertical one.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Example: the piece at Left 140 and Top 263 matches a placed
                                    ' control at Left 170 and Top 263.
                                    If triangle11_2.Left + 30 = ctrl3.Left And triangle11_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Overlap check for pass 3, the same as in the earlier passes.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                    triangle11_2.Enabled = True
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    triangle11_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' The form layout for pass 3: row one is the anchor's "b" value against chiffre1h, row
            ' two the left neighbour against chiffre1g, row three the right neighbour against
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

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

                ' Row three pairs chiffre4g with chiffre1d, with the same greater-first ordering
                ' for "-" and ":" and the random order for "x".
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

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
                ' Unused rows and the total are marked "/" and disabled as in the other passes,
                ' keyed on trd3 and trh3.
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

        ' When no pass snapped, for example a drop below the height limit or far from any placed
        ' piece, the piece returns to triangle11_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_2.Top = triangle11_1.Top
            triangle11_2.Left = triangle11_1.Left
        End If

        ' Only a completed snap reaches this point with a trg flag set, since every rejection
        ' above leaves early. The shared counter then rises by one and is shown in the compteur
        ' label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
