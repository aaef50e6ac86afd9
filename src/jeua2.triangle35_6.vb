' Handles the mouse release on triangle35_6: a right-button release swaps it for triangle35_1, and
' any other release tries to seat the piece against pieces already placed on Panel1. Three anchors
' are tried in turn, each later one only if the earlier ones found nothing: a disabled
' odd-numbered piece to its left, then one to its right, then one above. Each anchor must lie
' within 10 pixels of the drop, and the piece snaps exactly 30 pixels beside it or 53 pixels below
' it. After a snap, exact neighbours on the other free sides are looked up, and every matched side
' must pass the colour test done through couleur_triangle, or the piece returns to triangle35_1's
' position. Each matched side pairs a neighbour value obtained through chiffrage with one of this
' piece's fixed values, and the pairs fill a new calculseul form as up to three rows, using
' operation, chiffremultiple and nombrechiffre, which are read but never set here.
Partial Public Class jeua2
    Private Sub triangle35_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_6.MouseUpEvent

        ' Button code 2 is the right button. The piece is hidden and triangle35_1 is shown in its
        ' place, raised above the other controls so it is not covered. Nothing is placed, shown or
        ' counted on this path.
        If e.button = 2 Then

            triangle35_6.Visible = False
            triangle35_1.Visible = 1
            triangle35_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button code still runs the whole
        ' placement logic below without clearing it.
        If e.button = 1 Then
            _mouseDown = 0
        End If
        ' These flags record which anchor matched (trg1 to trg3) and which extra side matched for
        ' that anchor (trd, trh). They are zeroed on every release so that each drop is judged
        ' only on its own matches.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the piece's own values. chiffre1g is paired with a neighbour on its left,
        ' chiffre1d with a neighbour on its right, and chiffre1h with a neighbour above. Every
        ' pairing further down keeps this mapping.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 3

        ' Anchor 1 search: each name from triangle1_1 to triangle61_5 with odd suffix 1, 3 or 5,
        ' which is 183 names, is matched against every control in Panel1. Each pass therefore
        ' costs 183 times the number of controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is how this handler marks a placed
                        ' piece when it snaps. The drop must also be higher than socle1's top
                        ' minus triangle1_1's height, so drops lower than that never find an
                        ' anchor.
                        If ctrl.Enabled = 0 And triangle35_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The length 12 simply takes the rest of
                            ' the name. The d suffix selects the anchor's right side, the one that
                            ' faces this piece.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle is called for its effect on couleur, which is read
                            ' just below. It runs for every disabled candidate, not only the one
                            ' within reach.
                            couleur_triangle()
                            ' The top must be within 10 of the anchor's top, and the left within
                            ' 10 of the anchor's left plus 30. Example: for an anchor at Left 100
                            ' and Top 200, a drop at Left 136 and Top 195 gives 6 and -5, which
                            ' passes. A drop at Left 141 gives 11 and fails.
                            If triangle35_6.Top - ctrl.Top <= 10 And triangle35_6.Top - ctrl.Top >= -10 And triangle35_6.Left - (ctrl.Left + 30) <= 10 And triangle35_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Across this handler, couleur 4 passes every side test. Otherwise
                                ' each suffix accepts exactly one value: 1 for d, 2 for g and 3
                                ' for b.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is built from the same name as couleur1. chiffrage
                                    ' is then called for its effect on chiffred, which is copied
                                    ' at once into chiffre2d, the anchor value used in row 1 of
                                    ' the form.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap sets exact coordinates: same top, 30 to the right
                                    ' of the anchor. The neighbour checks that follow compare with
                                    ' plain equality, so they rely on this snap. Disabling marks
                                    ' the piece as placed, which is why the overlap check later
                                    ' has to exclude the piece's own name.
                                    triangle35_6.Top = ctrl.Top
                                    triangle35_6.Left = ctrl.Left + 30
                                    triangle35_6.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' A wrong colour on a reachable anchor sends the piece back to
                                    ' triangle35_1's coordinates and ends the handler. Nothing is
                                    ' shown or counted.
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' First extra side for anchor 1, checked only after a snap: a placed piece exactly 30 to
        ' the right at the same top, tested on its g side, which faces this piece.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works here because placed pieces sit on snapped
                                ' coordinates. Example: this piece at Left 130 and Top 200 matches
                                ' a piece at Left 160 and Top 200.
                                If triangle35_6.Left + 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()

                                        ' Kept for row 2 of the form, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so it must
                                        ' be re-enabled as well as moved back. Otherwise it would
                                        ' be left disabled at its home position.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        triangle35_6.Enabled = 1
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Second extra side for anchor 1: a placed piece exactly 53 above at the same left, tested
        ' on its b side. A match fills chiffre4b for row 3.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: this piece at Top 253 and Left 130 matches a piece at
                                ' Top 200 and Left 130.
                                If triangle35_6.Top - 53 = ctrl3.Top And triangle35_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                        chiffrage()

                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        triangle35_6.Enabled = 1
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check. If a disabled even-numbered piece already sits at exactly this position,
        ' the drop is undone. The check sits outside the trg1 test, so it runs whether or not
        ' anchor 1 matched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' triangle35_6 is itself even-numbered and has just been disabled by
                            ' the snap. Without the name test it would always collide with itself.
                            If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                ' The piece ends up enabled at triangle35_1's coordinates. Because
                                ' the handler exits here, no form is shown and the counter is not
                                ' raised, even though trg1 may already be 1.
                                triangle35_6.Enabled = True
                                triangle35_6.Top = triangle35_1.Top
                                triangle35_6.Left = triangle35_1.Left
                                triangle35_6.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each successful drop creates and shows its own calculseul instance. The form's fields
        ' are filled after Show, so the window appears and then receives its text.
        If trg1 = 1 Then
            Dim result As New calculseul
            result.Show()

            ' Row 1 pairs the anchor value chiffre2d with chiffre1g. Operation 1 adds them in
            ' fixed order, 2 and 4 put the larger value first, and 3 multiplies them in a random
            ' order. Any other operation value leaves row 1 untouched.
            If operation = 1 Then
                result.chiffre1.Text = chiffre2d
                result.chiffre2.Text = chiffre1g
                result.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example with operation 2: chiffre2d 2 and chiffre1g 4 fail the test, so the row
                ' reads 4 - 2. When the two values are equal, the Else branch runs and puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If

                result.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is below 1, so Int(2 * Rnd() + 1) yields only 1 or 2. Randomize reseeds from
                ' the timer first. A result of 1 keeps the anchor value first, and 2 swaps the
                ' two.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If
                result.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule. Example: values 9 and 4 give 9 : 4 in
                ' either order of the fields.
                If chiffre2d > chiffre1g Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If

                result.signe1.Text = ":"
            End If


            ' Row 2 follows the same operation rules, pairing chiffre3g with chiffre1d, and is
            ' filled only when the right-hand neighbour matched.
            If trd1 = 1 Then

                If operation = 1 Then
                    result.chiffre3.Text = chiffre3g
                    result.chiffre4.Text = chiffre1d
                    result.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = ":"
                End If

            End If
            ' Row 3 does the same with chiffre4b against chiffre1h, filled only when a piece above
            ' matched.
            If trh1 = 1 Then

                If operation = 1 Then
                    result.chiffre5.Text = chiffre4b
                    result.chiffre6.Text = chiffre1h
                    result.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        result.chiffre5.Text = chiffre4b
                        result.chiffre6.Text = chiffre1h
                    Else
                        result.chiffre5.Text = chiffre1h
                        result.chiffre6.Text = chiffre4b
                    End If
                    result.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        result.chiffre5.Text = chiffre4b
                        result.chiffre6.Text = chiffre1h
                    Else
                        result.chiffre5.Text = chiffre1h
                        result.chiffre6.Text = chiffre4b
                    End If
                    result.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        result.chiffre5.Text = chiffre4b
                        result.chiffre6.Text = chiffre1h
                    Else
                        result.chiffre5.Text = chiffre1h
                        result.chiffre6.Text = chiffre4b
                    End If
                    result.signe3.Text = ":"
                End If

            End If


            ' Rows without a matched neighbour show slashes in both operands, and their resultat
            ' box is set to a slash and disabled.
            If trd1 = 0 Then
                result.chiffre3.Text = "/"
                result.chiffre4.Text = "/"
                result.resultat2.Text = "/"
                result.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                result.chiffre5.Text = "/"
                result.chiffre6.Text = "/"
                result.resultat3.Text = "/"
                result.resultat3.Enabled = 0

            End If
            ' When only row 1 is filled, the total box is also set to a slash and disabled.
            If trd1 = 0 And trh1 = 0 Then
                result.total.Text = "/"
                result.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each operand of a filled row gets a label of
            ' nombrechiffre followed by x; for example, nombrechiffre 3 shows "3 x". Rows shown as
            ' slashes get no such label.
            If chiffremultiple = 1 Then

                result.m1.Text = CStr(nombrechiffre) & " x"
                result.m2.Text = CStr(nombrechiffre) & " x"

                If trd1 = 1 Then
                    result.m3.Text = CStr(nombrechiffre) & " x"
                    result.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    result.m5.Text = CStr(nombrechiffre) & " x"
                    result.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If
        ' Anchor 2 is tried only when anchor 1 found nothing. The piece goes to the left of a
        ' placed odd-numbered piece, 30 to the left of it.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height rule applies as for anchor 1. couleur1 now uses the
                            ' g suffix, the anchor's side that faces a piece on its left.
                            If ctrl.Enabled = 0 And triangle35_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Reach is measured against the anchor's left minus 30. Example:
                                ' an anchor at Left 100 accepts drops with Left from 60 to 80 and
                                ' a top within 10 of its own.
                                If triangle35_6.Top - ctrl.Top <= 10 And triangle35_6.Top - ctrl.Top >= -10 And triangle35_6.Left - (ctrl.Left - 30) <= 10 And triangle35_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The anchor's g value becomes row 1's operand and is
                                        ' paired with chiffre1d in the form.
                                        chiffre2g = chiffreg

                                        triangle35_6.Top = ctrl.Top
                                        triangle35_6.Left = ctrl.Left - 30
                                        triangle35_6.Enabled = 0
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' First extra side for anchor 2: a placed piece exactly 30 to the left at the same
            ' top, tested on its d side. Its value becomes chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle35_6.Left - 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            ' The piece is re-enabled because the snap above
                                            ' disabled it.
                                            triangle35_6.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Second extra side for anchor 2: a piece exactly 53 above at the same left, tested on
            ' its b side. It fills chiffre4b and row 3, as for anchor 1.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle35_6.Top - 53 = ctrl3.Top And triangle35_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as for anchor 1. Inside this branch it runs whether or not anchor
            ' 2 matched, so an unplaced piece dropped exactly onto a disabled even-numbered piece
            ' is also sent home.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                    triangle35_6.Enabled = True
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    triangle35_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for anchor 2. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h, all under the same operation
            ' rules as for anchor 1.
            If trg2 = 1 Then
                Dim result2 As New calculseul
                result2.Show()
                If operation = 1 Then
                    result2.chiffre1.Text = chiffre2g
                    result2.chiffre2.Text = chiffre1d
                    result2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        result2.chiffre1.Text = chiffre2g
                        result2.chiffre2.Text = chiffre1d
                    Else
                        result2.chiffre1.Text = chiffre1d
                        result2.chiffre2.Text = chiffre2g
                    End If

                    result2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        result2.chiffre1.Text = chiffre2g
                        result2.chiffre2.Text = chiffre1d
                    Else
                        result2.chiffre1.Text = chiffre1d
                        result2.chiffre2.Text = chiffre2g
                    End If
                    result2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        result2.chiffre1.Text = chiffre2g
                        result2.chiffre2.Text = chiffre1d
                    Else
                        result2.chiffre1.Text = chiffre1d
                        result2.chiffre2.Text = chiffre2g
                    End If
                    result2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left-hand neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        result2.chiffre3.Text = chiffre3d
                        result2.chiffre4.Text = chiffre1g
                        result2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            result2.chiffre3.Text = chiffre3d
                            result2.chiffre4.Text = chiffre1g
                        Else
                            result2.chiffre3.Text = chiffre1g
                            result2.chiffre4.Text = chiffre3d
                        End If
                        result2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            result2.chiffre3.Text = chiffre3d
                            result2.chiffre4.Text = chiffre1g
                        Else
                            result2.chiffre3.Text = chiffre1g
                            result2.chiffre4.Text = chiffre3d
                        End If
                        result2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            result2.chiffre3.Text = chiffre3d
                            result2.chiffre4.Text = chiffre1g
                        Else
                            result2.chiffre3.Text = chiffre1g
                            result2.chiffre4.Text = chiffre3d
                        End If
                        result2.signe2.Text = ":"
                    End If

                End If
                ' Row 3 is filled only when a piece above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        result2.chiffre5.Text = chiffre4b
                        result2.chiffre6.Text = chiffre1h
                        result2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            result2.chiffre5.Text = chiffre4b
                            result2.chiffre6.Text = chiffre1h
                        Else
                            result2.chiffre5.Text = chiffre1h
                            result2.chiffre6.Text = chiffre4b
                        End If
                        result2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            result2.chiffre5.Text = chiffre4b
                            result2.chiffre6.Text = chiffre1h
                        Else
                            result2.chiffre5.Text = chiffre1h
                            result2.chiffre6.Text = chiffre4b
                        End If
                        result2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            result2.chiffre5.Text = chiffre4b
                            result2.chiffre6.Text = chiffre1h
                        Else
                            result2.chiffre5.Text = chiffre1h
                            result2.chiffre6.Text = chiffre4b
                        End If
                        result2.signe3.Text = ":"
                    End If

                End If

                ' Unmatched rows and the total are blanked exactly as for anchor 1.
                If trd2 = 0 Then
                    result2.chiffre3.Text = "/"
                    result2.chiffre4.Text = "/"
                    result2.resultat2.Text = "/"
                    result2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    result2.chiffre5.Text = "/"
                    result2.chiffre6.Text = "/"
                    result2.resultat3.Text = "/"
                    result2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    result2.total.Text = "/"
                    result2.total.Enabled = 0
                End If
                If chiffremultiple = 1 Then

                    result2.m1.Text = CStr(nombrechiffre) & " x"
                    result2.m2.Text = CStr(nombrechiffre) & " x"

                    If trd2 = 1 Then
                        result2.m3.Text = CStr(nombrechiffre) & " x"
                        result2.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        result2.m5.Text = CStr(nombrechiffre) & " x"
                        result2.m6.Text = CStr(nombrechiffre) & " x"
                    End If

                End If


            End If
        End If
        ' Anchor 3 is tried only when neither side anchor matched. The piece goes below a placed
        ' odd-numbered piece, and that piece's b side is read.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle35_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The top must be within 10 of the anchor's top plus 53, and the
                                ' left within 10 of the anchor's left. Example: an anchor at Top
                                ' 200 and Left 100 accepts tops from 243 to 263 and lefts from 90
                                ' to 110.
                                If triangle35_6.Top - ctrl.Top - 53 <= 10 And triangle35_6.Top - ctrl.Top - 53 >= -10 And triangle35_6.Left - ctrl.Left <= 10 And triangle35_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly 53 below the anchor and
                                        ' aligns their left edges. The anchor's value goes to
                                        ' chiffre2b and is paired later with chiffre1h.
                                        triangle35_6.Top = ctrl.Top + 53
                                        triangle35_6.Left = ctrl.Left
                                        triangle35_6.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' First extra side for anchor 3: a piece exactly 30 to the left at the same top,
            ' tested on its d side. It gives chiffre3d for row 2.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle35_6.Left - 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Second extra side for anchor 3 is a piece exactly 30 to the right on its g side,
            ' because the side above is already taken by the anchor. Its value goes to chiffre4g
            ' for row 3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle35_6.Left + 30 = ctrl3.Left And triangle35_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check again. It runs whether or not anchor 3 matched.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                    triangle35_6.Enabled = True
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    triangle35_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for anchor 3. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d, under the same operation rules.
            If trg3 = 1 Then
                Dim result3 As New calculseul
                result3.Show()
                If operation = 1 Then
                    result3.chiffre1.Text = chiffre2b
                    result3.chiffre2.Text = chiffre1h
                    result3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        result3.chiffre1.Text = chiffre2b
                        result3.chiffre2.Text = chiffre1h
                    Else
                        result3.chiffre1.Text = chiffre1h
                        result3.chiffre2.Text = chiffre2b
                    End If
                    result3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        result3.chiffre1.Text = chiffre2b
                        result3.chiffre2.Text = chiffre1h
                    Else
                        result3.chiffre1.Text = chiffre1h
                        result3.chiffre2.Text = chiffre2b
                    End If
                    result3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        result3.chiffre1.Text = chiffre2b
                        result3.chiffre2.Text = chiffre1h
                    Else
                        result3.chiffre1.Text = chiffre1h
                        result3.chiffre2.Text = chiffre2b
                    End If
                    result3.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour matched.
                If trd3 = 1 Then

                    If operation = 1 Then
                        result3.chiffre3.Text = chiffre3d
                        result3.chiffre4.Text = chiffre1g
                        result3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            result3.chiffre3.Text = chiffre3d
                            result3.chiffre4.Text = chiffre1g
                        Else
                            result3.chiffre3.Text = chiffre1g
                            result3.chiffre4.Text = chiffre3d
                        End If
                        result3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            result3.chiffre3.Text = chiffre3d
                            result3.chiffre4.Text = chiffre1g
                        Else
                            result3.chiffre3.Text = chiffre1g
                            result3.chiffre4.Text = chiffre3d
                        End If
                        result3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            result3.chiffre3.Text = chiffre3d
                            result3.chiffre4.Text = chiffre1g
                        Else
                            result3.chiffre3.Text = chiffre1g
                            result3.chiffre4.Text = chiffre3d
                        End If
                        result3.signe2.Text = ":"
                    End If

                End If
                ' Row 3 here comes from the right-hand neighbour, not from a piece above.
                If trh3 = 1 Then

                    If operation = 1 Then
                        result3.chiffre5.Text = chiffre4g
                        result3.chiffre6.Text = chiffre1d
                        result3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            result3.chiffre5.Text = chiffre4g
                            result3.chiffre6.Text = chiffre1d
                        Else
                            result3.chiffre5.Text = chiffre1d
                            result3.chiffre6.Text = chiffre4g
                        End If
                        result3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            result3.chiffre5.Text = chiffre4g
                            result3.chiffre6.Text = chiffre1d
                        Else
                            result3.chiffre5.Text = chiffre1d
                            result3.chiffre6.Text = chiffre4g
                        End If
                        result3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            result3.chiffre5.Text = chiffre4g
                            result3.chiffre6.Text = chiffre1d
                        Else
                            result3.chiffre5.Text = chiffre1d
                            result3.chiffre6.Text = chiffre4g
                        End If
                        result3.signe3.Text = ":"
                    End If

                End If

                ' Unmatched rows and the total are blanked as for the other anchors.
                If trd3 = 0 Then
                    result3.chiffre3.Text = "/"
                    result3.chiffre4.Text = "/"
                    result3.resultat2.Text = "/"
                    result3.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    result3.chiffre5.Text = "/"
                    result3.chiffre6.Text = "/"
                    result3.resultat3.Text = "/"
                    result3.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    result3.total.Text = "/"
                    result3.total.Enabled = 0
                End If
                If chiffremultiple = 1 Then

                    result3.m1.Text = CStr(nombrechiffre) & " x"
                    result3.m2.Text = CStr(nombrechiffre) & " x"

                    If trd3 = 1 Then
                        result3.m3.Text = CStr(nombrechiffre) & " x"
                        result3.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        result3.m5.Text = CStr(nombrechiffre) & " x"
                        result3.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' No anchor matched, so the piece returns to triangle35_1's coordinates. It was never
        ' disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_6.Top = triangle35_1.Top
            triangle35_6.Left = triangle35_1.Left
        End If
        ' Only drops that kept an anchor reach this point, because colour and overlap failures
        ' have already exited. compteurtriangle goes up by one and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = CStr(compteurtriangle)
        End If
    End Sub

End Class
