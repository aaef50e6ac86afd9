' Handles the mouse being released over the triangle54_2 piece. Button 2 swaps it for
' triangle54_3. Any other release tries to snap the piece next to a placed, disabled triangle in
' Panel1: first to its right, then to its left, then below it. A snap only holds when the value
' that couleur_triangle leaves in couleur suits the touching side. After a snap the handler looks
' for placed triangles touching the piece's other two sides and refuses a spot already held by an
' even-numbered triangle. It then opens a calculseul form with one operand pair per touching side,
' built from this piece's fixed values and the values chiffrage returns.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every exit path either leaves the piece snapped and disabled or moves it back onto
    ''' triangle54_1's position. compteurtriangle only increases when the method reaches its end
    ''' with one of the trg flags set.
    ''' </summary>
    Private Sub triangle54_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_2.MouseUpEvent
        ' Button 2 never tries a placement. It hides this piece and shows triangle54_3 in front of
        ' the other controls, so the swap leaves flags, counters and the piece's position
        ' untouched.
        If e.button = 2 Then
            triangle54_2.Visible = False
            triangle54_3.Visible = True
            triangle54_3.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1. Any other non-2 button value still goes through
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags must be reset on every release because they are shared fields. trgN
        ' records which of the three placements snapped; trdN and trhN record whether a second or
        ' third side also touches a placed triangle. A stale value from a previous drop would open
        ' a calculseul form or add to the counter wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own operands, one per side. The g, d and h suffixes pair with the
        ' neighbour sides read below, and they are reassigned on each release so nothing else can
        ' leave them changed.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 2
        ' Placement 1 tries the right of a placed piece. Names triangle1_1 through triangle61_5
        ' with odd suffixes are rebuilt one by one, and each name scans every control in Panel1,
        ' so a pass costs 183 name checks times the control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' With a = 12 and b = 3 this builds "triangle12_3". Names with no matching control
                ' are simply skipped.
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The piece must also be
                        ' higher than socle1.Top minus triangle1_1.Height. For example, with
                        ' socle1.Top = 500 and a height of 53, Top must be below 447.
                        If ctrl.Enabled = False And triangle54_2.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle".
                            ' "triangle12_3" becomes "12_3", so couleur1 is "coul12_3d" and names
                            ' the d side of that neighbour.
                            couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop counts as touching when the piece lies within 10 pixels
                            ' both ways of the point 30 pixels right of the neighbour. For
                            ' example, a neighbour at Left 200, Top 100 accepts drops at Left 220
                            ' to 240 and Top 90 to 110.
                            If Me.triangle54_2.Top - ctrl.Top <= 10 And Me.triangle54_2.Top - ctrl.Top >= -10 And Me.triangle54_2.Left - (ctrl.Left + 30) <= 10 And Me.triangle54_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur values 1 and 4 accept a piece on the d side. Any
                                ' other value sends the piece home and ends the handler without a
                                ' calculation.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping aligns the piece exactly, at the same Top and 30
                                    ' pixels right. The exact-equality checks that follow rely on
                                    ' this alignment, and disabling the piece marks it as placed
                                    ' for later drops.
                                    Me.triangle54_2.Top = ctrl.Top
                                    Me.triangle54_2.Left = ctrl.Left + 30
                                    Me.triangle54_2.Enabled = False
                                    trg1 = 1
                                Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                    Me.triangle54_2.Left = Me.triangle54_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The extra side checks below only run after a snap, because they compare exact
        ' coordinates that only a snapped piece has.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is read here, because a placed triangle
                                ' exactly 30 pixels to the right touches this piece's other side.
                                couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Equality is exact here, unlike the ±10 window used for the snap,
                                ' so only pieces already aligned on the same grid are found.
                                If Me.triangle54_2.Left + 30 = ctrl2.Left And Me.triangle54_2.Top = ctrl2.Top Then
                                    ' A mismatch on this second side undoes the whole placement,
                                    ' including the snap just made. The piece goes home and is
                                    ' re-enabled, and no form opens.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                        Me.triangle54_2.Left = Me.triangle54_1.Left
                                        Me.triangle54_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This third check looks at a placed triangle exactly 53 pixels above the piece at the
        ' same Left, and reads its b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If Me.triangle54_2.Top - 53 = ctrl3.Top And Me.triangle54_2.Left = ctrl3.Left Then
                                    ' Every couleur value from 1 to 4 is accepted on the b side,
                                    ' so only a value outside that range rejects the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                        Me.triangle54_2.Left = Me.triangle54_1.Left
                                        Me.triangle54_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' An overlap check follows. It runs whether or not a snap happened and tests the
        ' even-suffixed names (_2, _4 and _6 for every number up to 61). A disabled one sitting at
        ' exactly the same position, other than this piece, sends the piece home re-enabled before
        ' any form is shown or the counter is touched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since
                            ' triangle54_2 is itself one of the scanned even names and is disabled
                            ' after a snap.
                            If Me.triangle54_2.Top = ctrl4.Top And Me.triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then
                                Me.triangle54_2.Enabled = True
                                Me.triangle54_2.Top = Me.triangle54_1.Top
                                Me.triangle54_2.Left = Me.triangle54_1.Left
                                Me.triangle54_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A calculseul form is opened only when placement 1 snapped and every check above passed.
        ' Row 1 pairs the neighbour's d value with chiffre1g.
        If trg1 = 1 Then
            Dim p As New calculseul
            p.Show()

            ' operation selects the sign. 1 keeps the neighbour value first. 2 and 4 put whichever
            ' value compares greater first, so 4 against 9 is written 9 - 4 or 9 : 4. 3 picks the
            ' order at random.
            If operation = 1 Then
                p.chiffre1.Text = chiffre2d
                p.chiffre2.Text = chiffre1g

                p.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else
                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If
                p.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd. Int(2 * Rnd() + 1) can only be 1 or 2, because Rnd is
                ' below 1; for example, Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else
                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If
                p.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else
                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If
                p.signe1.Text = ":"
            End If




            ' Row 2 is filled only when a placed triangle touched the right side. Its d-side value
            ' from chiffre3g is paired with this piece's chiffre1d, using the same ordering rules
            ' as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    p.chiffre3.Text = chiffre3g
                    p.chiffre4.Text = chiffre1d
                    p.signe2.Text = "+"





                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else
                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If
                    p.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else
                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If

                    p.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else
                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If
                    p.signe2.Text = ":"
                End If
            End If






            ' Row 3 pairs the value from the triangle above with chiffre1h. It is filled only when
            ' trh1 was set.
            If trh1 = 1 Then
                If operation = 1 Then
                    p.chiffre5.Text = chiffre4b
                    p.chiffre6.Text = chiffre1h

                    p.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else
                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If
                    p.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else
                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If
                    p.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else
                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If
                    p.signe3.Text = ":"


                End If
            End If
            ' Rows with no touching neighbour show "/" in both operands and in the result box, and
            ' that result box is disabled.
            If trd1 = 0 Then
                p.chiffre3.Text = "/"
                p.chiffre4.Text = "/"
                p.resultat2.Text = "/"
                p.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                p.chiffre5.Text = "/"
                p.chiffre6.Text = "/"
                p.resultat3.Text = "/"
                p.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row exists. With one extra side,
            ' the total stays editable.
            If trd1 = 0 And trh1 = 0 Then
                p.total.Text = "/"
                p.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
            ' followed by " x". Rows left as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                p.m1.Text = nombrechiffre & " x"
                p.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    p.m3.Text = nombrechiffre & " x"
                    p.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    p.m5.Text = nombrechiffre & " x"
                    p.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' Placement 2 is tried only when placement 1 did not snap. It looks for a placed triangle
        ' to the piece's right and reads that neighbour's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_2.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target point is 30 pixels left of the neighbour, within the
                                ' same ±10 window. A neighbour at Left 200 accepts drops at Left
                                ' 160 to 180.
                                If Me.triangle54_2.Top - ctrl.Top <= 10 And Me.triangle54_2.Top - ctrl.Top >= -10 And Me.triangle54_2.Left - (ctrl.Left - 30) <= 10 And Me.triangle54_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle54_2.Top = ctrl.Top
                                        Me.triangle54_2.Left = ctrl.Left - 30
                                        Me.triangle54_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here. It is not read in this handler.
                                        gauche = 1
                                    Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                        Me.triangle54_2.Left = Me.triangle54_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' After a left snap, a placed triangle exactly 30 pixels
                                    ' further left is read on its d side, with couleur 1 or 4
                                    ' accepted as before.
                                    If Me.triangle54_2.Left - 30 = ctrl2.Left And Me.triangle54_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                            Me.triangle54_2.Left = Me.triangle54_1.Left
                                            Me.triangle54_2.Enabled = True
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
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' The check above mirrors placement 1: same 53-pixel offset, b
                                    ' side, any couleur from 1 to 4.
                                    If Me.triangle54_2.Top - 53 = ctrl3.Top And Me.triangle54_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                            Me.triangle54_2.Left = Me.triangle54_1.Left
                                            Me.triangle54_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same even-name overlap check. It runs again because the piece may have
            ' moved in this branch.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle54_2.Top = ctrl4.Top And Me.triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then
                                    Me.triangle54_2.Enabled = True
                                    Me.triangle54_2.Top = Me.triangle54_1.Top
                                    Me.triangle54_2.Left = Me.triangle54_1.Left
                                    Me.triangle54_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form rows for placement 2 pair chiffre2g with chiffre1d, chiffre3d with chiffre1g,
            ' and chiffre4b with chiffre1h. The g/d pairing is swapped compared with placement 1
            ' because the piece now sits on the other side.
            If trg2 = 1 Then
                Dim b As New calculseul
                b.Show()

                If operation = 1 Then
                    b.chiffre1.Text = chiffre2g
                    b.chiffre2.Text = chiffre1d
                    b.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If
                    b.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If
                    b.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If
                    b.signe1.Text = ":"
                End If




                ' Row 2 uses the neighbour found on the left side (trd2), with the same operation
                ' rules as row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        b.chiffre3.Text = chiffre3d
                        b.chiffre4.Text = chiffre1g
                        b.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If
                        b.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If
                        b.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If
                        b.signe2.Text = ":"
                    End If
                End If

                ' Row 3 again takes the value from the triangle above, which was stored in
                ' chiffre4b by the check in this branch.
                If trh2 = 1 Then
                    If operation = 1 Then
                        b.chiffre5.Text = chiffre4b
                        b.chiffre6.Text = chiffre1h

                        b.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If
                        b.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If
                        b.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If
                        b.signe3.Text = ":"

                    End If
                End If
                ' The "/" markers work as in placement 1, but they are driven by this branch's
                ' trd2 and trh2 flags.
                If trd2 = 0 Then
                    b.chiffre3.Text = "/"
                    b.chiffre4.Text = "/"
                    b.resultat2.Text = "/"
                    b.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    b.chiffre5.Text = "/"
                    b.chiffre6.Text = "/"
                    b.resultat3.Text = "/"
                    b.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    b.total.Text = "/"
                    b.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    b.m1.Text = nombrechiffre & " x"
                    b.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        b.m3.Text = nombrechiffre & " x"
                        b.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        b.m5.Text = nombrechiffre & " x"
                        b.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If




        ' Placement 3 runs only when neither side placement snapped. The piece goes under a placed
        ' triangle, and that neighbour's b side is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_2.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The piece must land within 10 pixels of the point 53 pixels
                                ' below the neighbour, at the same Left. A neighbour at Top 100
                                ' accepts Top 143 to 163.
                                If Me.triangle54_2.Top - ctrl.Top - 53 <= 10 And Me.triangle54_2.Top - ctrl.Top - 53 >= -10 And Me.triangle54_2.Left - ctrl.Left <= 10 And Me.triangle54_2.Left - ctrl.Left >= -10 Then
                                    ' Any couleur from 1 to 4 accepts a piece hung below, unlike
                                    ' the side placements.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is aligned exactly 53 pixels below the
                                        ' neighbour. The side checks that follow rely on this
                                        ' exact position.
                                        Me.triangle54_2.Top = ctrl.Top + 53
                                        Me.triangle54_2.Left = ctrl.Left
                                        Me.triangle54_2.Enabled = False
                                        trg3 = 1
                                    Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                        Me.triangle54_2.Left = Me.triangle54_1.Left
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
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' After hanging below, a placed triangle exactly 30 pixels to
                                    ' the left is read on its d side, filling chiffre3d and trd3.
                                    If Me.triangle54_2.Left - 30 = ctrl2.Left And Me.triangle54_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                            Me.triangle54_2.Left = Me.triangle54_1.Left
                                            Me.triangle54_2.Enabled = True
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
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' A placed triangle exactly 30 pixels to the right is read on
                                    ' its g side, filling chiffre4g and trh3. There is no vertical
                                    ' check in this branch.
                                    If Me.triangle54_2.Left + 30 = ctrl3.Left And Me.triangle54_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else : Me.triangle54_2.Top = Me.triangle54_1.Top
                                            Me.triangle54_2.Left = Me.triangle54_1.Left
                                            Me.triangle54_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The even-name overlap check runs a third time, for the position reached by placement
            ' 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If Me.triangle54_2.Top = ctrl4.Top And Me.triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then

                                    Me.triangle54_2.Enabled = True
                                    Me.triangle54_2.Top = Me.triangle54_1.Top
                                    Me.triangle54_2.Left = Me.triangle54_1.Left
                                    Me.triangle54_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form rows for placement 3 pair chiffre2b with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim c As New calculseul
                c.Show()
                If operation = 1 Then
                    c.chiffre1.Text = chiffre2b
                    c.chiffre2.Text = chiffre1h
                    c.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If
                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If
                    c.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = ":"



                    End If
                End If
                ' Row 3 here comes from the right-hand neighbour, not from a triangle above, so it
                ' uses chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        c.chiffre5.Text = chiffre4g
                        c.chiffre6.Text = chiffre1d
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If
                        c.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If
                        c.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get the same "/" markers, driven by trd3 and trh3.
                If trd3 = 0 Then
                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no placement snapped (too far from every neighbour, or below the height limit), the
        ' piece goes back onto triangle54_1's position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle54_2.Top = Me.triangle54_1.Top
            Me.triangle54_2.Left = Me.triangle54_1.Left
        End If
        ' Each completed placement adds 1 to compteurtriangle and shows it in compteur. A right
        ' click, a rejection or an overlap never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
