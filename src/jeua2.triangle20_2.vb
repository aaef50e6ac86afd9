' Handles the release of the mouse over the tile triangle20_2, either swapping it for triangle20_3
' on a right click or trying to lock it into the board held in Panel1. Up to three placement
' attempts run in turn: against the right side of a placed tile, then its left side, then below
' it. A match needs a fitting edge colour, read through couleur1 and couleur_triangle; its number
' is read through chiffre and chiffrage. After a snap, the other touching neighbours are checked
' the same way, and overlap with a placed even-suffixed tile is refused. A new calculseul form is
' then filled with one operand pair per touching edge, with sign and order chosen by operation.
' Any refusal puts the tile back at triangle20_1's position and ends the handler, and only a
' successful snap raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A drop is resolved entirely from control positions: a control in Panel1 with Enabled = False
    ''' is treated as a tile already on the board, and triangle20_2 becomes such a tile by being
    ''' disabled when it snaps. The trg, trd and trh flags of each attempt record which edges
    ''' matched, and they decide which rows of the calculseul form get operands and which are
    ''' blanked.
    ''' </summary>
    Private Sub triangle20_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_2.MouseUpEvent
        ' A right click shows triangle20_3 in this tile's place. The placement logic below does not
        ' run for triangle20_2 after a right release.
        If e.button = 2 Then
            triangle20_2.Visible = False
            triangle20_3.Visible = True
            triangle20_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, but any button other than the right one still
        ' goes on to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine edge flags are cleared on every release, so an earlier drop cannot leave a flag
        ' set that would open a form or bump the counter this time. Flags 1, 2 and 3 belong to the
        ' three placement attempts in that order.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's own three edges. Every operand pair below
        ' combines one of them with the number read from the touching edge of a neighbour.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1h = 1
        ' First attempt: snap triangle20_2 just to the right of a placed tile. The loops build
        ' every name from triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only, and scan
        ' all of Panel1 for each name, so the search touches 183 names.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is only considered while the tile's top is above socle1's top
                        ' by at least the height of triangle1_1. A drop lower than that never
                        ' matches here.
                        If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so for
                            ' triangle20_1 the key becomes "coul20_1d". After couleur_triangle
                            ' runs, couleur is read as that edge's colour code.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()
                            ' Both offsets must lie within plus or minus 10 pixels of the slot 30
                            ' pixels right of ctrl. Example: ctrl at Left 100, Top 200 and the
                            ' tile at Left 135, Top 195 give 135 − 130 = 5 and 195 − 200 = −5, so
                            ' it snaps to Left 130, Top 200.
                            If triangle20_2.Top - ctrl.Top <= 10 And triangle20_2.Top - ctrl.Top >= -10 And triangle20_2.Left - (ctrl.Left + 30) <= 10 And triangle20_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Against a neighbour's edge ending in "d" only colours 1 and 4
                                ' fit. Elsewhere "g" edges accept 3 or 4 and "b" edges accept 2 or
                                ' 4, so colour 4 fits on every edge.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The same key is handed to chiffrage, after which chiffred is
                                    ' read as the neighbour's number and kept in chiffre2d as the
                                    ' first operand of row one.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The position is forced exactly onto the slot, so the
                                    ' neighbour checks that follow can compare coordinates with =
                                    ' instead of a tolerance. Disabling the tile marks it as
                                    ' placed for every later scan.
                                    triangle20_2.Top = ctrl.Top
                                    triangle20_2.Left = ctrl.Left + 30
                                    triangle20_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch inside the snap window rejects the drop
                                    ' outright: the tile returns to triangle20_1's position and no
                                    ' form opens.
                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With the tile now snapped, look for a placed tile exactly 30 pixels to its right at the
        ' same top. Its "g" edge must carry colour 3 or 4 to supply row two.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Exact equality is used because the snap above already aligned
                                ' the tile to the grid.
                                If triangle20_2.Left + 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffreg is read after chiffrage runs and stored as the
                                        ' first operand of row two.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the placement: the tile
                                        ' goes back and is re-enabled so it is no longer counted
                                        ' as placed.
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        triangle20_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If


        ' Third edge of the first attempt: a placed tile at the same left and exactly 53 pixels
        ' higher. Its "b" edge must be colour 2 or 4 and supplies row three through chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()
                                If triangle20_2.Top - 53 = ctrl3.Top And triangle20_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        triangle20_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on the even-suffixed names _2, _4 and _6. If any placed one other than
        ' triangle20_2 itself sits at exactly the tile's position, the drop is refused and the
        ' tile returns to triangle20_1.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself, since
                            ' triangle20_2 has just been disabled by the snap and would otherwise
                            ' always collide.
                            If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then
                                triangle20_2.Enabled = True
                                triangle20_2.Top = triangle20_1.Top
                                triangle20_2.Left = triangle20_1.Left
                                triangle20_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is opened only after all checks pass, so a refused drop never shows one.
        If trg1 = 1 Then


            ' A fresh calculseul instance is created and shown on each successful drop. Its fields
            ' are filled after Show, so they are set on the visible form.
            Dim calculseul As New calculseul
            calculseul.Show()

            ' Addition keeps a fixed order: the neighbour's number first, then this tile's own
            ' edge number.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value by the > comparison goes first. Example:
                ' chiffre2d 9 and chiffre1g 7 give "9 − 7", while chiffre2d 3 gives "7 − 3". On a
                ' tie the else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance. That picks the factor order at random for
                ' multiplication.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, shown with the ":"
                ' sign.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = ":"

            End If


            ' Row two is filled only when the neighbour on the right matched. It pairs that
            ' neighbour's number with this tile's fixed chiffre1d, under the same four operation
            ' rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If

                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If

                    calculseul.signe2.Text = ":"

                End If
            End If
            ' Row three pairs the number from the tile above with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h

                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If

                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h

                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If

                    calculseul.signe3.Text = ":"

                End If
            End If
            ' Rows without a matching neighbour show "/" in both operands and in their result, and
            ' the result field is disabled so it cannot be answered.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' With only row one filled, the total field is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into the m
            ' labels of row one and of each other filled row.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre.ToString + " x"
                calculseul.m2.Text = nombrechiffre.ToString + " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre.ToString + " x"
                    calculseul.m4.Text = nombrechiffre.ToString + " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre.ToString + " x"
                    calculseul.m6.Text = nombrechiffre.ToString + " x"
                End If
            End If
        End If


        ' Second attempt, tried only when the first did not snap: the tile goes 30 pixels left of
        ' a placed tile, reading that tile's "g" edge, which must be colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The window is plus or minus 10 pixels around ctrl.Left − 30.
                                ' Example: ctrl at Left 100 and the tile at Left 65 give 65 − 70 =
                                ' −5, which is inside, so it snaps to Left 70.
                                If triangle20_2.Top - ctrl.Top <= 10 And triangle20_2.Top - ctrl.Top >= -10 And triangle20_2.Left - (ctrl.Left - 30) <= 10 And triangle20_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre2g becomes the first operand of row one for this
                                        ' attempt, paired with this tile's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle20_2.Top = ctrl.Top
                                        triangle20_2.Left = ctrl.Left - 30
                                        triangle20_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The neighbour check looks at a placed tile exactly 30 pixels to the tile's left. Its
            ' "d" edge must be colour 1 or 4 and is read into chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle20_2.Left - 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' As in the first attempt, the tile exactly 53 pixels higher at the same left supplies
            ' row three through its "b" edge. The same chiffre4b is reused.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()
                                    If triangle20_2.Top - 53 = ctrl3.Top And triangle20_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap refusal as before, run on the tile's position after this attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then
                                    triangle20_2.Enabled = True
                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left
                                    triangle20_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form pairs chiffre2g with chiffre1d in row one, chiffre3d with chiffre1g in row
            ' two, and chiffre4b with chiffre1h in row three. Order and sign follow the same
            ' operation rules.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If

                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If

                    calculseul.signe1.Text = ":"

                End If

                ' Row two is filled only if the left-side neighbour matched, otherwise it is
                ' blanked below.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = ":"

                    End If
                End If
                ' Row three is filled only if the tile above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h

                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If

                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h

                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If

                        calculseul.signe3.Text = ":"

                    End If
                End If
                ' Unmatched rows of this attempt are blanked and disabled exactly as in the first
                ' form.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule, applied to this attempt's flags.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre.ToString + " x"
                    calculseul.m2.Text = nombrechiffre.ToString + " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre.ToString + " x"
                        calculseul.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre.ToString + " x"
                        calculseul.m6.Text = nombrechiffre.ToString + " x"
                    End If
                End If
            End If
        End If


        ' Third attempt, tried only when neither side snap happened: the tile is placed directly
        ' below a placed tile, reading that tile's "b" edge, which must be colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                Call couleur_triangle()
                                ' The window is plus or minus 10 pixels around ctrl.Top + 53 and
                                ' ctrl.Left. Example: ctrl at Top 200 and the tile at Top 258 give
                                ' 258 − 200 − 53 = 5, so the tile snaps to Top 253.
                                If triangle20_2.Top - ctrl.Top - 53 <= 10 And triangle20_2.Top - ctrl.Top - 53 >= -10 And triangle20_2.Left - ctrl.Left <= 10 And triangle20_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        Call chiffrage()
                                        ' chiffre2b is the first operand of row one here and is
                                        ' paired with this tile's chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle20_2.Top = ctrl.Top + 53
                                        triangle20_2.Left = ctrl.Left
                                        triangle20_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping below, the placed tile 30 pixels to the left must show colour 1 or 4
            ' on its "d" edge. It supplies row two through chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle20_2.Left - 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The placed tile 30 pixels to the right must show colour 3 or 4 on its "g" edge. It
            ' supplies row three through chiffre4g, paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle20_2.Left + 30 = ctrl3.Left And triangle20_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap refusal, applied to the position reached by this attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then
                                    triangle20_2.Enabled = True
                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left
                                    triangle20_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d. That differs from the other attempts because the touching edges are
            ' different ones.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If

                    calculseul.signe1.Text = ":"

                End If

                ' Row two is filled only if the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = ":"

                    End If
                End If

                ' Row three is filled only if the right neighbour matched, with the larger-first
                ' rule for "-" and ":" as before.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If
                ' Unfilled rows and, when both are unfilled, the total are blanked and disabled as
                ' in the earlier forms.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The multiplier prefix is added only to rows this attempt actually filled.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre.ToString + " x"
                    calculseul.m2.Text = nombrechiffre.ToString + " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre.ToString + " x"
                        calculseul.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre.ToString + " x"
                        calculseul.m6.Text = nombrechiffre.ToString + " x"
                    End If
                End If
            End If
        End If


        ' If no snap happened in any direction, the tile returns to triangle20_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_2.Top = triangle20_1.Top
            triangle20_2.Left = triangle20_1.Left
        End If
        ' The counter rises by one per successful drop, whichever attempt snapped, because at most
        ' one of the three flags can be set. Refused drops leave the handler earlier and are never
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
