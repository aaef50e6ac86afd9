' Handles the release of the draggable piece triangle55_2 on Panel1. It tries to snap the piece
' beside a disabled piece, since this handler disables a piece when it snaps it. It then checks
' which other disabled pieces touch the snapped piece's remaining sides and opens a calculseul
' form with one arithmetic row per touching side. Three placements are tried in turn: to the right
' of a piece, to the left of one, then below one, each only if the earlier one did not snap.
' Pieces are found by building names such as triangle12_3 and matching them against
' Panel1.Controls. Side data passes through shared fields: couleur1 and chiffre are set before
' couleur_triangle and chiffrage are called, and couleur and chiffreg, chiffred or chiffreb are
' read after.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Buttons 2 and 1 are the only values tested, so a release with any other button skips both
    ''' checks, leaves _mouseDown as it was and goes straight to placement.
    ''' </summary>
    Private Sub triangle55_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_2.MouseUpEvent

        ' A right click swaps in triangle55_3 and hides this control, and the placement code below
        ' does not run for triangle55_2.
        If e.button = 2 Then
            triangle55_2.Visible = False
            triangle55_3.Visible = True
            ' BringToFront raises triangle55_3 in Panel1's z-order so the swapped-in piece is not
            ' drawn under other controls.
            triangle55_3.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            ' Clears the drag flag only on a left release; _mouseDown lives outside this handler.
            _mouseDown = False
        End If

        ' One form variable per placement path; only the form for the path that snapped is
        ' created, and a new form is made on each successful drop.
        Dim calcululg, calcululd, calcululh As calculseul

        ' trgN records that path N snapped the piece, and trdN and trhN record that its second and
        ' third side found a neighbour. These nine flags are not declared in this handler, so they
        ' are all zeroed before any test below reads them; otherwise values from an earlier drop
        ' would pick the wrong branch.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece's own sides, with suffixes g, d and h. Each row of a
        ' calculseul form pairs one of them with the number of the neighbouring side it touches.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 1

        ' Path 1 looks for a disabled piece whose right side the piece was dropped against. Names
        ' are built for numbers 1 to 61 with odd suffixes 1, 3 and 5, which gives 183 names, and
        ' each name is compared against every Panel1 control.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled and the dragged piece's top is
                        ' more than one triangle1_1 height above socle1's top, so drops near the
                        ' base never snap.
                        If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. couleur_triangle is called
                            ' after couleur1 is set, and its outcome is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' The snap window is 10 px either way around the spot 30 px right of
                            ' the candidate at the same top. Example: a candidate at Left 100, Top
                            ' 200 and a drop at Left 135, Top 195 give 5 and -5, so the piece
                            ' snaps to Left 130, Top 200.
                            If triangle55_2.Top - ctrl.Top <= 10 And triangle55_2.Top - ctrl.Top >= -10 And triangle55_2.Left - (ctrl.Left + 30) <= 10 And triangle55_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 2 or 4 accepts a piece on this side. chiffrage then
                                ' runs on the same key, and its chiffred result becomes chiffre2d,
                                ' which row 1 pairs with chiffre1g.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle55_2.Top = ctrl.Top
                                    triangle55_2.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it meet the Enabled = False test
                                    ' used for placed pieces. The outer scan keeps going and now
                                    ' compares other candidates against the snapped position.
                                    triangle55_2.Enabled = False

                                    trg1 = 1

                                Else
                                    ' An in-window candidate with an unaccepted couleur sends the
                                    ' piece back to triangle55_1's location and ends the handler,
                                    ' so no form opens and the counter does not change.
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left

                                    Exit Sub
                                End If
                            End If


                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then

            ' Second side for path 1: a disabled piece exactly 30 px to the right at the same top
            ' touches this piece's d side, so that piece's g key is looked up. Exact equality is
            ' required here, with no 10 px window.
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If triangle55_2.Left + 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then


                                    ' couleur 3 or 4 accepts the piece, and the chiffreg result
                                    ' becomes chiffre3g, which row 2 later pairs with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap moves the piece back to
                                        ' triangle55_1's location and re-enables it, undoing the
                                        ' Enabled = False set at the snap.
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        triangle55_2.Enabled = True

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
            ' Third side: a disabled piece exactly 53 px higher at the same left touches this
            ' piece's h side with its b side.
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle55_2.Top - 53 = ctrl3.Top And triangle55_2.Left = ctrl3.Left Then
                                    ' Any couleur from 1 to 4 accepts the piece; any other value
                                    ' undoes the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by path 2. Each path reads it
                                        ' only when its own trh flag was set during the same drop.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        triangle55_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Overlap check, which runs whether or not path 1 snapped: a disabled control with an even
        ' suffix (2, 4 or 6) at exactly this piece's top and left undoes the drop. triangle55_2 is
        ' itself in that name set and is disabled after a snap, hence the name exclusion.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                triangle55_2.Enabled = True
                                triangle55_2.Top = triangle55_1.Top
                                triangle55_2.Left = triangle55_1.Left
                                triangle55_2.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next


            Next
        Next

        ' Form for path 1. Row 1 pairs the right-side neighbour's d number with this piece's g
        ' number, and operation picks the sign and the operand order.
        If trg1 = 1 Then
            calcululg = New calculseul()
            calcululg.Show()


            ' operation 1 is addition, shown in the order found: neighbour number first, then this
            ' piece's number.
            If operation = 1 Then
                calcululg.chiffre1.Text = chiffre2d
                calcululg.chiffre2.Text = chiffre1g
                calcululg.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction and division, the operand that compares greater goes first. For
                ' example, chiffre2d 3 and chiffre1g 5 display as 5 - 3, and equal values take the
                ' Else branch and put chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcululg.chiffre1.Text = chiffre2d
                    calcululg.chiffre2.Text = chiffre1g
                Else
                    calcululg.chiffre1.Text = chiffre1g
                    calcululg.chiffre2.Text = chiffre2d
                End If
                calcululg.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer and Rnd returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2. This only flips which operand is shown first for
                ' multiplication.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcululg.chiffre1.Text = chiffre2d
                    calcululg.chiffre2.Text = chiffre1g
                Else
                    calcululg.chiffre1.Text = chiffre1g
                    calcululg.chiffre2.Text = chiffre2d
                End If

                calcululg.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Same larger-first ordering as subtraction, so a division row never shows the
                ' smaller operand as the dividend.
                If chiffre2d > chiffre1g Then
                    calcululg.chiffre1.Text = chiffre2d
                    calcululg.chiffre2.Text = chiffre1g
                Else
                    calcululg.chiffre1.Text = chiffre1g
                    calcululg.chiffre2.Text = chiffre2d
                End If

                calcululg.signe1.Text = ":"
            End If

            ' Row 2 is filled only if the right-hand neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcululg.chiffre3.Text = chiffre3g
                    calcululg.chiffre4.Text = chiffre1d
                    calcululg.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcululg.chiffre3.Text = chiffre3g
                        calcululg.chiffre4.Text = chiffre1d
                    Else
                        calcululg.chiffre3.Text = chiffre1d
                        calcululg.chiffre4.Text = chiffre3g
                    End If
                    calcululg.signe2.Text = "-"


                ElseIf operation = 3 Then
                    ' Multiplication reseeds and draws again for each row, so each row's operand
                    ' order is chosen separately.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcululg.chiffre3.Text = chiffre3g
                        calcululg.chiffre4.Text = chiffre1d
                    Else
                        calcululg.chiffre3.Text = chiffre1d
                        calcululg.chiffre4.Text = chiffre3g
                    End If

                    calcululg.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcululg.chiffre3.Text = chiffre3g
                        calcululg.chiffre4.Text = chiffre1d
                    Else
                        calcululg.chiffre3.Text = chiffre1d
                        calcululg.chiffre4.Text = chiffre3g
                    End If

                    calcululg.signe2.Text = ":"
                End If

            End If


            ' Row 3 pairs the upper neighbour's number chiffre4b with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcululg.chiffre5.Text = chiffre4b
                    calcululg.chiffre6.Text = chiffre1h
                    calcululg.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcululg.chiffre5.Text = chiffre4b
                        calcululg.chiffre6.Text = chiffre1h
                    Else
                        calcululg.chiffre5.Text = chiffre1h
                        calcululg.chiffre6.Text = chiffre4b
                    End If
                    calcululg.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcululg.chiffre5.Text = chiffre4b
                        calcululg.chiffre6.Text = chiffre1h
                    Else
                        calcululg.chiffre5.Text = chiffre1h
                        calcululg.chiffre6.Text = chiffre4b
                    End If

                    calcululg.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcululg.chiffre5.Text = chiffre4b
                        calcululg.chiffre6.Text = chiffre1h
                    Else
                        calcululg.chiffre5.Text = chiffre1h
                        calcululg.chiffre6.Text = chiffre4b
                    End If

                    calcululg.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show "/" in both operands and the result, and their result
            ' box is disabled.
            If trd1 = 0 Then
                calcululg.chiffre3.Text = "/"
                calcululg.chiffre4.Text = "/"
                calcululg.resultat2.Text = "/"
                calcululg.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcululg.chiffre5.Text = "/"
                calcululg.chiffre6.Text = "/"
                calcululg.resultat3.Text = "/"
                calcululg.resultat3.Enabled = False
            End If

            ' total is disabled only when rows 2 and 3 are both absent, which leaves a single
            ' pairing.
            If trd1 = 0 And trh1 = 0 Then
                calcululg.total.Text = "/"
                calcululg.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two m labels get nombrechiffre followed
            ' by " x". The m labels of absent rows are left unchanged.
            If chiffremultiple = 1 Then


                calcululg.m1.Text = nombrechiffre & " x"
                calcululg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcululg.m3.Text = nombrechiffre & " x"
                    calcululg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcululg.m5.Text = nombrechiffre & " x"
                    calcululg.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If

        ' Path 2 runs only if path 1 found no candidate in its window. The drop must be within 10
        ' px of the spot 30 px left of a disabled piece, whose g side then touches this piece's d
        ' side.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: a candidate at Left 100 gives a target Left of 70, and
                                ' a drop at Left 62 gives 62 - 70 = -8, so the piece snaps to Left
                                ' 70 at the candidate's top.
                                If triangle55_2.Top - ctrl.Top <= 10 And triangle55_2.Top - ctrl.Top >= -10 And triangle55_2.Left - (ctrl.Left - 30) <= 10 And triangle55_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' couleur 3 or 4 accepts the piece. The neighbour's g number
                                    ' becomes chiffre2g, and gauche is set to 1; gauche is not
                                    ' read in this handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_2.Top = ctrl.Top
                                        triangle55_2.Left = ctrl.Left - 30
                                        triangle55_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left

                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then

                ' Second side for path 2: a disabled piece exactly 30 px further left touches this
                ' piece's g side, so that piece's d key is used.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle55_2.Left - 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then


                                        ' couleur 2 or 4 accepts the piece, and the chiffred
                                        ' result becomes chiffre3d, which row 2 pairs with
                                        ' chiffre1g.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True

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

                ' Upper neighbour, tested as in path 1: exactly 53 px above at the same left, any
                ' couleur from 1 to 4, with the result stored in chiffre4b.
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle55_2.Top - 53 = ctrl3.Top And triangle55_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' Same overlap check as after path 1, repeated here because path 2 may have moved the
            ' piece when it snapped.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                    triangle55_2.Enabled = True
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left
                                    triangle55_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next


                Next
            Next

            ' Form for path 2. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h, using the same sign and
            ' ordering rules as path 1.
            If trg2 = 1 Then

                calcululd = New calculseul()
                calcululd.Show()


                If operation = 1 Then
                    calcululd.chiffre1.Text = chiffre2g
                    calcululd.chiffre2.Text = chiffre1d
                    calcululd.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The operand that compares greater goes first for subtraction; equal values
                    ' put chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcululd.chiffre1.Text = chiffre2g
                        calcululd.chiffre2.Text = chiffre1d
                    Else
                        calcululd.chiffre1.Text = chiffre1d
                        calcululd.chiffre2.Text = chiffre2g
                    End If
                    calcululd.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcululd.chiffre1.Text = chiffre2g
                        calcululd.chiffre2.Text = chiffre1d
                    Else
                        calcululd.chiffre1.Text = chiffre1d
                        calcululd.chiffre2.Text = chiffre2g
                    End If

                    calcululd.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcululd.chiffre1.Text = chiffre2g
                        calcululd.chiffre2.Text = chiffre1d
                    Else
                        calcululd.chiffre1.Text = chiffre1d
                        calcululd.chiffre2.Text = chiffre2g
                    End If

                    calcululd.signe1.Text = ":"
                End If
                ' Row 2 here uses the left-hand neighbour's number found by the scan at Left - 30.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcululd.chiffre3.Text = chiffre3d
                        calcululd.chiffre4.Text = chiffre1g
                        calcululd.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcululd.chiffre3.Text = chiffre3d
                            calcululd.chiffre4.Text = chiffre1g
                        Else
                            calcululd.chiffre3.Text = chiffre1g
                            calcululd.chiffre4.Text = chiffre3d
                        End If
                        calcululd.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcululd.chiffre3.Text = chiffre3d
                            calcululd.chiffre4.Text = chiffre1g
                        Else
                            calcululd.chiffre3.Text = chiffre1g
                            calcululd.chiffre4.Text = chiffre3d
                        End If

                        calcululd.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcululd.chiffre3.Text = chiffre3d
                            calcululd.chiffre4.Text = chiffre1g
                        Else
                            calcululd.chiffre3.Text = chiffre1g
                            calcululd.chiffre4.Text = chiffre3d
                        End If

                        calcululd.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calcululd.chiffre5.Text = chiffre4b
                        calcululd.chiffre6.Text = chiffre1h
                        calcululd.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcululd.chiffre5.Text = chiffre4b
                            calcululd.chiffre6.Text = chiffre1h
                        Else
                            calcululd.chiffre5.Text = chiffre1h
                            calcululd.chiffre6.Text = chiffre4b
                        End If
                        calcululd.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcululd.chiffre5.Text = chiffre4b
                            calcululd.chiffre6.Text = chiffre1h
                        Else
                            calcululd.chiffre5.Text = chiffre1h
                            calcululd.chiffre6.Text = chiffre4b
                        End If

                        calcululd.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcululd.chiffre5.Text = chiffre4b
                            calcululd.chiffre6.Text = chiffre1h
                        Else
                            calcululd.chiffre5.Text = chiffre1h
                            calcululd.chiffre6.Text = chiffre4b
                        End If

                        calcululd.signe3.Text = ":"
                    End If
                End If

                ' Absent rows get the same "/" filling and disabled result boxes as in path 1.
                If trd2 = 0 Then
                    calcululd.chiffre3.Text = "/"
                    calcululd.chiffre4.Text = "/"
                    calcululd.resultat2.Text = "/"
                    calcululd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcululd.chiffre5.Text = "/"
                    calcululd.chiffre6.Text = "/"
                    calcululd.resultat3.Text = "/"
                    calcululd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcululd.total.Text = "/"
                    calcululd.total.Enabled = False
                End If
                If chiffremultiple = 1 Then



                    calcululd.m1.Text = nombrechiffre & " x"
                    calcululd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcululd.m3.Text = nombrechiffre & " x"
                        calcululd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calcululd.m5.Text = nombrechiffre & " x"
                        calcululd.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If
        End If

        ' Path 3 runs only when neither side placement had a candidate in its window. The piece is
        ' dropped below a disabled piece, so that piece's b side touches this piece's h side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' The window is centred 53 px below the candidate at the same
                                ' left. Example: a candidate at Top 100, Left 40 and a drop at Top
                                ' 160, Left 45 give 160 - 100 - 53 = 7 and 5, so the piece snaps
                                ' to Top 153, Left 40.
                                If triangle55_2.Top - ctrl.Top - 53 <= 10 And triangle55_2.Top - ctrl.Top - 53 >= -10 And (triangle55_2.Left - ctrl.Left <= 10 And triangle55_2.Left - ctrl.Left >= -10) Then

                                    ' Any couleur from 1 to 4 accepts the piece, and chiffre2b
                                    ' holds the upper piece's b number, which row 1 pairs with
                                    ' chiffre1h.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle55_2.Top = ctrl.Top + 53
                                        triangle55_2.Left = ctrl.Left
                                        triangle55_2.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left

                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                ' Left neighbour: a disabled piece exactly 30 px to the left touches this piece's
                ' g side through its d key.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle55_2.Left - 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then


                                        ' couleur 2 or 4 accepts the piece, and the result goes to
                                        ' chiffre3d, which is paired with chiffre1g.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True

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
                ' Right neighbour: a disabled piece exactly 30 px to the right, using its g key.
                ' In this path trh3 marks this side neighbour, not a piece above.
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle55_2.Left + 30 = ctrl3.Left And triangle55_2.Top = ctrl3.Top Then


                                        ' couleur 3 or 4 accepts the piece, and the result goes to
                                        ' chiffre4g, which row 3 pairs with chiffre1d.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check once more, against the position set by path 3's snap.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                    triangle55_2.Enabled = True
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left
                                    triangle55_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for path 3. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                calcululh = New calculseul()
                calcululh.Show()
                If operation = 1 Then
                    calcululh.chiffre1.Text = chiffre2b
                    calcululh.chiffre2.Text = chiffre1h
                    calcululh.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcululh.chiffre1.Text = chiffre2b
                        calcululh.chiffre2.Text = chiffre1h
                    Else
                        calcululh.chiffre1.Text = chiffre1h
                        calcululh.chiffre2.Text = chiffre2b
                    End If
                    calcululh.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcululh.chiffre1.Text = chiffre2b
                        calcululh.chiffre2.Text = chiffre1h
                    Else
                        calcululh.chiffre1.Text = chiffre1h
                        calcululh.chiffre2.Text = chiffre2b
                    End If
                    calcululh.signe1.Text = "x"


                ElseIf operation = 4 Then

                    ' The operand that compares greater goes first; equal values put chiffre1h
                    ' first.
                    If chiffre2b > chiffre1h Then
                        calcululh.chiffre1.Text = chiffre2b
                        calcululh.chiffre2.Text = chiffre1h
                    Else
                        calcululh.chiffre1.Text = chiffre1h
                        calcululh.chiffre2.Text = chiffre2b
                    End If

                    calcululh.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcululh.chiffre3.Text = chiffre3d
                        calcululh.chiffre4.Text = chiffre1g
                        calcululh.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcululh.chiffre3.Text = chiffre3d
                            calcululh.chiffre4.Text = chiffre1g
                        Else
                            calcululh.chiffre3.Text = chiffre1g
                            calcululh.chiffre4.Text = chiffre3d
                        End If
                        calcululh.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcululh.chiffre3.Text = chiffre3d
                            calcululh.chiffre4.Text = chiffre1g
                        Else
                            calcululh.chiffre3.Text = chiffre1g
                            calcululh.chiffre4.Text = chiffre3d
                        End If

                        calcululh.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcululh.chiffre3.Text = chiffre3d
                            calcululh.chiffre4.Text = chiffre1g
                        Else
                            calcululh.chiffre3.Text = chiffre1g
                            calcululh.chiffre4.Text = chiffre3d
                        End If

                        calcululh.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calcululh.chiffre5.Text = chiffre4g
                        calcululh.chiffre6.Text = chiffre1d
                        calcululh.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcululh.chiffre5.Text = chiffre4g
                            calcululh.chiffre6.Text = chiffre1d
                        Else
                            calcululh.chiffre5.Text = chiffre1d
                            calcululh.chiffre6.Text = chiffre4g
                        End If
                        calcululh.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcululh.chiffre5.Text = chiffre4g
                            calcululh.chiffre6.Text = chiffre1d
                        Else
                            calcululh.chiffre5.Text = chiffre1d
                            calcululh.chiffre6.Text = chiffre4g
                        End If

                        calcululh.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcululh.chiffre5.Text = chiffre4g
                            calcululh.chiffre6.Text = chiffre1d
                        Else
                            calcululh.chiffre5.Text = chiffre1d
                            calcululh.chiffre6.Text = chiffre4g
                        End If

                        calcululh.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are filled with "/" and their result boxes disabled, as in the other
                ' two paths.
                If trd3 = 0 Then
                    calcululh.chiffre3.Text = "/"
                    calcululh.chiffre4.Text = "/"
                    calcululh.resultat2.Text = "/"
                    calcululh.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcululh.chiffre5.Text = "/"
                    calcululh.chiffre6.Text = "/"
                    calcululh.resultat3.Text = "/"
                    calcululh.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcululh.total.Text = "/"
                    calcululh.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    calcululh.m1.Text = nombrechiffre & " x"
                    calcululh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcululh.m3.Text = nombrechiffre & " x"
                        calcululh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcululh.m5.Text = nombrechiffre & " x"
                        calcululh.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' No path snapped, so the piece returns to triangle55_1's position. Reaching this point
        ' means no candidate fell inside any snap window, because an in-window match with an
        ' unaccepted couleur would already have exited.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_2.Top = triangle55_1.Top
            triangle55_2.Left = triangle55_1.Left
        End If

        ' Each successful drop adds one to compteurtriangle and shows it in compteur. Undone drops
        ' leave through Exit Sub earlier and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
