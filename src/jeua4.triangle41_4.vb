' Places the draggable tile triangle41_4 on Panel1 when a mouse button is released over it, and
' opens a calculseul form when the tile fits next to tiles already placed. The handler tries three
' attachments in turn: to the right of a disabled odd-numbered tile, then to its left, then below
' it. Each attempt first accepts a drop within 10 pixels of the target spot, checks the touching
' edge through couleur_triangle and reads its number through chiffrage, then snaps the tile
' exactly. It then looks for up to two further touching tiles and rejects an exact overlap with a
' disabled even-numbered tile. Shared form fields carry the state between these steps: the
' trg/trd/trh flags, the chiffre values, couleur and operation. A rejected fit sends the tile back
' to the position of triangle41_1.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release of triangle41_4. An Exit Sub anywhere below leaves the tile wherever
    ''' the last assignment put it. It also skips both the calculation form and the counter update
    ''' at the end of the handler.
    ''' </summary>
    Private Sub triangle41_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_4.MouseUpEvent
        ' Right release hides this tile and shows triangle41_5 on top instead. The rest of the
        ' handler does not run for triangle41_4 after a right release.
        If e.button = 2 Then
            triangle41_4.Visible = False
            triangle41_5.Visible = True
            triangle41_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. Any button other than 2 still falls through to
        ' all of the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trgN marks the main attachment of attempt N (1 right of a tile, 2 left of it, 3 below
        ' it). trdN and trhN mark the two extra contacts that attempt found; these fill rows 2 and
        ' 3 of the form. All nine are cleared on each release, so a flag from an earlier drop
        ' cannot open rows for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge numbers of triangle41_4 itself: 5 on its g side and 1 on its d and h sides.
        ' Each is used as the second operand against the number of whichever neighbour edge
        ' touches that side. For example, a tile sitting to its left pairs its d number with
        ' chiffre1g.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1h = 1

        ' First attempt: build every odd-numbered name from triangle1_1 to triangle61_5 (b = 1, 3,
        ' 5) and search Panel1 for a control with that name. Because b is odd, triangle41_4 never
        ' matches itself here. The scan does not stop at a fit, so a later fitting tile overwrites
        ' the position and chiffre2d set by an earlier one.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as already placed. The moving tile's Top must
                        ' also be above socle1.Top minus one tile height, so a drop on or next to
                        ' the base never attaches in this scan.
                        If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives the key coul12_3d for that tile's d
                            ' edge. couleur_triangle is called with this key in couleur1, and
                            ' couleur is tested after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Fit test for sitting 30 pixels to the right of the placed tile, with
                            ' 10 pixels of slack each way on both axes. Example: ctrl.Left = 100
                            ' and triangle41_4.Left = 138 gives 138 - 130 = 8, which fits. A Left
                            ' of 142 gives 12, which does not fit.
                            If triangle41_4.Top - ctrl.Top <= 10 And triangle41_4.Top - ctrl.Top >= -10 And triangle41_4.Left - (ctrl.Left + 30) <= 10 And triangle41_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this d edge only colour values 2 or 4 are accepted. Any other
                                ' value rejects the drop at once, even if another tile further on
                                ' in the scan would have fitted.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage is called with the same key placed in chiffre. Its
                                    ' result is read from chiffred as the left tile's number for
                                    ' row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap to the exact offset, then disable the tile. Being
                                    ' disabled is how placed tiles are recognised by every scan in
                                    ' this handler.
                                    triangle41_4.Top = ctrl.Top
                                    triangle41_4.Left = ctrl.Left + 30
                                    triangle41_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near fit with the wrong colour returns the tile to
                                    ' triangle41_1's position and ends the handler. Enabled is
                                    ' left as it is, and no flag or counter changes.
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second contact for attempt 1: a disabled odd tile exactly 30 pixels to the right of the
        ' snapped tile, read through its g edge. Exact equality is enough here because the tile
        ' now sits on the snapped grid position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in g, so this contact is judged on the neighbour's
                                ' g edge, which faces triangle41_4's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle41_4.Left + 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
                                    ' A g edge accepts any colour value from 1 to 4. Any other
                                    ' value undoes the placement, and Enabled is set back to True
                                    ' because the snap above had disabled the tile.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g later meets this tile's chiffre1d in row 2 of
                                        ' the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        triangle41_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Third contact for attempt 1: a disabled odd tile exactly 53 pixels higher at the same
        ' Left, read through its b edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle41_4.Top - 53 = ctrl3.Top And triangle41_4.Left = ctrl3.Left Then
                                    ' A b edge accepts only colour values 1 or 4. A mismatch
                                    ' undoes the snap in the same way as the right-hand contact
                                    ' does.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by attempt 2 for its upper
                                        ' contact. Only the attempt that ran on this release has
                                        ' set it.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        triangle41_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against the even-numbered tiles (index 2, 4 or 6). If a disabled one has
        ' exactly the same Top and Left, the drop is undone and the handler ends before any form
        ' opens. This check runs even when the first attempt attached nothing.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle41_4 is itself even-numbered
                            ' and, after a snap, disabled, so it would otherwise match its own
                            ' position.
                            If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                triangle41_4.Enabled = True
                                triangle41_4.Top = triangle41_1.Top
                                triangle41_4.Left = triangle41_1.Left
                                triangle41_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown for each successful attempt-1 drop. Row 1
        ' pairs the left tile's d number with this tile's g number.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' operation 1 to 4 selects +, -, x or :. Any other value leaves row 1's operands and
            ' sign unset, while the '/' filling below still runs.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is shown first, and ties go to the Else branch.
                ' Example: chiffre2d = 3 and chiffre1g = 5 shows 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance. For example, Rnd = 0.7 gives Int(2.4) = 2, so the operands are swapped.
                ' For multiplication only the display order is random.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else : calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. For example, 1 and 5
                ' show as 5 : 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand contact was found. It pairs that tile's g
            ' number with this tile's d number, using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the upper contact was found. It pairs that tile's b number
            ' with this tile's h number.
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
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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

            ' A missing contact shows '/' in its row and disables the matching result box, so only
            ' rows with two operands can be answered.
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
            ' The total box is disabled only when both extra rows are missing, which leaves a
            ' single operation on the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x" as a prefix. Rows 2 and 3 get the prefix only when their contact exists.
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


        ' Second attempt, tried only when attempt 1 attached nothing: sit 30 pixels to the left of
        ' an odd tile, touching its g edge. It uses the same disabled test, base-height test and
        ' 10-pixel slack as attempt 1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The g-edge key is built from the placed tile's name, because
                                ' triangle41_4 would touch that tile's g side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl.Left = 100 targets Left 70. A drop at 77 differs
                                ' by 7 and snaps to 70, while a drop at 82 differs by 12 and is
                                ' ignored.
                                If triangle41_4.Top - ctrl.Top <= 10 And triangle41_4.Top - ctrl.Top >= -10 And triangle41_4.Left - (ctrl.Left - 30) <= 10 And triangle41_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the right tile's g number for row 1. It
                                        ' is later paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle41_4.Top = ctrl.Top
                                        triangle41_4.Left = ctrl.Left - 30
                                        triangle41_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is never cleared by this
                                        ' handler, so it stays 1 after later drops of any kind.
                                        gauche = 1
                                    Else
                                        ' A near fit on a g edge whose colour is outside 1 to 4
                                        ' returns the tile to triangle41_1's position and ends the
                                        ' handler.
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Extra contact on the far side: a disabled odd tile exactly 30 pixels to the left,
            ' read through its d edge, which accepts colour 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Left - 30 is used because the neighbour sits to the left of
                                    ' the snapped tile, the mirror of attempt 1's Left + 30 test.
                                    If triangle41_4.Left - 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Extra contact above, exactly as in attempt 1: 53 pixels higher at the same Left,
            ' judged on the b edge with colour 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle41_4.Top - 53 = ctrl3.Top And triangle41_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-overlap rejection as in attempt 1, applied to the attempt-2 position
            ' before any form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                    triangle41_4.Enabled = True
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    triangle41_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs the right tile's g number with this tile's d number. Row 2 pairs the
            ' left contact's d number with chiffre1g, and row 3 pairs the upper contact with
            ' chiffre1h.
            If trg2 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Ordering follows attempt 1: larger first for subtraction, and ties fall to
                    ' the Else branch, which puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The random order is drawn again for each row, so the rows of one form can
                    ' show their operands in different orders.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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

                ' The same '/' filling and disabling as in attempt 1, driven by trd2 and trh2.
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

                ' The multiplier prefix is applied only to rows that have operands, as in attempt
                ' 1.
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

        ' Third attempt, tried only when neither side attachment happened: hang 53 pixels below an
        ' odd tile, touching its b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The b-edge key tests the upper tile's lower side, which meets
                                ' triangle41_4's h side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The vertical target is ctrl.Top + 53, with 10 pixels of slack on
                                ' each axis. Example: ctrl.Top = 200 and a drop at Top 248 gives
                                ' 248 - 200 - 53 = -5, which fits and snaps Top to 253.
                                If triangle41_4.Top - ctrl.Top - 53 <= 10 And triangle41_4.Top - ctrl.Top - 53 >= -10 And triangle41_4.Left - ctrl.Left <= 10 And triangle41_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b holds the upper tile's number for row 1. It is
                                        ' paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle41_4.Top = ctrl.Top + 53
                                        triangle41_4.Left = ctrl.Left
                                        triangle41_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Extra contact on the left: a disabled odd tile exactly 30 pixels to the left, judged
            ' on its d edge with colour 2 or 4. It fills row 2 through trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_4.Left - 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Extra contact on the right: a disabled odd tile exactly 30 pixels to the right,
            ' judged on its g edge with any colour from 1 to 4. It fills row 3 through trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle41_4.Left + 30 = ctrl3.Left And triangle41_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is written only here and meets chiffre1d
                                            ' in row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-overlap rejection against disabled even-numbered tiles, applied to
            ' the attempt-3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                    triangle41_4.Enabled = True
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    triangle41_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the upper tile's b number with chiffre1h. Row 2 pairs the left neighbour
            ' with chiffre1g, and row 3 pairs the right neighbour with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Ordering follows the earlier attempts: larger first for subtraction and
                    ' division, with ties going to the Else branch.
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
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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


                ' Row 2 uses chiffre3d from the left neighbour. This field is shared with attempt
                ' 2, but only one attempt runs per release.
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
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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


                ' Row 3 is the only place chiffre4g is shown. Swapping and larger-first ordering
                ' work as in rows 1 and 2.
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
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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

                ' The same '/' filling and disabling as in the earlier attempts, driven by trd3
                ' and trh3.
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

                ' The multiplier prefix is applied only to filled rows, as in the other two
                ' attempts.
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

        ' When no attempt attached, the tile returns to triangle41_1's position. Enabled needs no
        ' reset, since no snap disabled it on this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_4.Top = triangle41_1.Top
            triangle41_4.Left = triangle41_1.Left
        End If

        ' Any successful attachment increments compteurtriangle and shows the new value in
        ' compteur. Rejected drops exit earlier and never reach this step, so they are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
