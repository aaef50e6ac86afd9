' Decides where a released triangle40_6 tile lands on Panel1 and, when it joins placed tiles,
' opens a calculseul sheet built from the numbers on the touching edges. Control passes through up
' to three placement paths in priority order. Each path first snaps the tile to a disabled
' odd-numbered tile within 10 pixels, then looks for more neighbours at exact 30-pixel horizontal
' or 53-pixel vertical offsets, then rejects the drop if a disabled even-numbered tile already
' holds that spot. The handler shares state with the rest of the form through fields such as the
' tr flags, the chiffre values, couleur1 and couleur, chiffre and operation. For that reason
' couleur_triangle and chiffrage are always called right after couleur1 or chiffre is set, and
' couleur, chiffred, chiffreg or chiffreb are read straight after those calls.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of triangle40_6. A right click swaps it for triangle40_1. Any other
    ''' release then tries three snap attempts in a fixed order: beside a neighbour's d edge, else
    ''' beside a neighbour's g edge, else below a neighbour's b edge. A drop that snaps opens one
    ''' calculseul sheet and adds one to the placed count. A drop that conflicts sends the tile back
    ''' to triangle40_1's position.
    ''' </summary>
    Private Sub triangle40_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_6.MouseUpEvent
        ' BringToFront makes the swapped-in tile draw above any overlapping control in Panel1; the
        ' exit skips every snap test, so no sheet opens and the counter is unchanged.
        If e.button = 2 Then
            triangle40_6.Visible = False
            triangle40_1.Visible = True
            triangle40_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release with a button value other than 1 or 2
        ' still runs all the snap checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are form fields, not locals, so they still hold the previous drop's
        ' results; zeroing them keeps an earlier drop from filling rows or opening a sheet now.
        ' Each group of three with the same digit belongs to one placement path: the g flag marks
        ' the snap itself and the d and h flags mark extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers this tile puts forward on its own sides: chiffre1g is paired with a
        ' neighbour's d value, chiffre1d with a neighbour's g value and chiffre1h with a
        ' neighbour's b value when the sheet rows are filled.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1h = 7
        ' First path: place the tile to the right of a placed tile, against that tile's d edge.
        ' Only suffixes 1, 3 and 5 of tiles 1 to 61 are tried, and each of those 183 names is
        ' found by scanning every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Name matching goes through the whole collection each time, so the cost grows
                ' with both the 183 names and the number of controls on the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed; the Top test also requires the drop to
                        ' sit at least one tile height above socle1, so drops down on the base
                        ' never snap in this search.
                        If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' "triangle12_3" gives "coul12_3d"; a length of 12 is more than any
                            ' suffix up to "61_5" needs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the vertical offset and the horizontal offset from the
                            ' spot 30 pixels right of the candidate must both lie within ±10. With
                            ' a candidate at Left 100, Top 200, a drop at Left 125, Top 195 gives
                            ' -5 and -5 and snaps to Left 130, Top 200; a drop at Left 145 gives
                            ' 15 and is ignored.
                            If triangle40_6.Top - ctrl.Top <= 10 And triangle40_6.Top - ctrl.Top >= -10 And triangle40_6.Left - (ctrl.Left + 30) <= 10 And triangle40_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 is accepted on a d edge; any other value
                                ' counts as a clash and sends the tile back at once.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage gets the same key as the colour lookup, and
                                    ' chiffred is copied into chiffre2d before any later call can
                                    ' overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle40_6.Top = ctrl.Top
                                    triangle40_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the same test
                                    ' the other searches apply to their candidates. The loops are
                                    ' not left after a snap, so later candidates are compared with
                                    ' the snapped position.
                                    triangle40_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A clash in this first search returns the tile without
                                    ' changing Enabled, and no sheet opens and nothing is counted.
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Exact equality is enough from here because the tile now sits on the grid. A disabled
        ' tile exactly 30 pixels to the right at the same Top must give couleur 2 or 4 on its g
        ' edge to be paired with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' This search runs over the same 183 names; more than one match simply
                    ' overwrites chiffre3g, and the last one found wins.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle40_6.Left + 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g supplies the neighbour half of the second
                                        ' sheet row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Re-enabling is needed because the snap disabled the
                                        ' tile; without it the tile would keep the placed marking
                                        ' while back at triangle40_1's position.
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        triangle40_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Third test in this path: a tile exactly 53 pixels higher at the same Left whose b edge
        ' gives couleur 3 or 4. For example, a tile snapped at Top 200 looks for a candidate at
        ' Top 147, and that candidate's value fills the third row through chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle40_6.Top - 53 = ctrl3.Top And triangle40_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A clash on the b edge undoes the snap the same way as a
                                        ' side clash: the tile goes back, is enabled again, and
                                        ' the handler ends.
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        triangle40_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Occupancy check over even-numbered tiles (suffixes 2, 4, 6): a disabled one at exactly
        ' the same Top and Left means the spot is taken. It runs after the neighbour searches but
        ' before any sheet is created, so a rejected drop leaves no sheet and no count. It also
        ' runs when the tile did not snap, and then it compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle40_6 is itself in this even set and is disabled after a
                            ' snap, so without the name test it would match its own position and
                            ' reject every successful drop.
                            If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6" Then
                                triangle40_6.Enabled = True
                                triangle40_6.Top = triangle40_1.Top
                                triangle40_6.Left = triangle40_1.Left
                                triangle40_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' A sheet opens only when this first path snapped; the new calculseul is shown first and
        ' its fields are filled afterward.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' The first row pairs the neighbour's d value with chiffre1g, and operation picks the
            ' sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other operation value leaves the
            ' row's numbers and sign as the sheet provides them.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number is put first: chiffre2d 5 and chiffre1g 8 give
                ' 8 - 5. On a tie the else branch puts chiffre1g first, which shows the same
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2
                ' with equal chance; that draw decides which factor is shown first. Randomize
                ' reseeds from the system timer before each draw.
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
                ' Division uses the same larger-first order as subtraction, so the first number
                ' shown is never the smaller one.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"

            End If

            ' The second row is filled only when the right-hand neighbour was found; it pairs
            ' chiffre3g with this tile's chiffre1d under the same sign and ordering rules as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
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


            ' The third row pairs the value of the neighbour above (chiffre4b) with chiffre1h,
            ' again with the same rules.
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

            ' A row without a neighbour gets "/" in both number boxes and its result box is
            ' disabled, so no answer can be entered there.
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

            ' When neither extra row is in use, the total box also shows "/" and is disabled. When
            ' at least one extra row is in use, it is left as the sheet provides it.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x"
            ' before both of its numbers, for example "3 x" when nombrechiffre is 3. Rows left as
            ' "/" get no label.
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


        ' The second path runs only if the first one did not snap. It places the tile to the left
        ' of a placed tile, against that tile's g edge, which must give couleur 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on the spot 30 pixels left of the
                                ' candidate. A candidate at Left 100 gives a target Left of 70, so
                                ' a drop at Left 78 gives an offset of 8 and snaps to 70.
                                If triangle40_6.Top - ctrl.Top <= 10 And triangle40_6.Top - ctrl.Top >= -10 And triangle40_6.Left - (ctrl.Left - 30) <= 10 And triangle40_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_6.Top = ctrl.Top
                                        triangle40_6.Left = ctrl.Left - 30
                                        triangle40_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this path, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' With the tile on the grid, a tile exactly 30 pixels to its left must give couleur 1
            ' or 4 on its d edge; its value goes to chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Here Left - 30 is tested, the mirror of the first path's
                                    ' Left + 30, because the snap target now sits on the other
                                    ' side.
                                    If triangle40_6.Left - 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next

            End If

            ' Next, a tile exactly 53 pixels above at the same Left whose b edge gives couleur 3
            ' or 4 feeds the third row through chiffre4b, as in the first path.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle40_6.Top - 53 = ctrl3.Top And triangle40_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' The occupancy check runs again because this path may have moved the tile to a
            ' different spot than the first path would have.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6" Then
                                    triangle40_6.Enabled = True
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    triangle40_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In this sheet the first row pairs chiffre2g with chiffre1d, the opposite sides from
            ' the first path; the later rows pair chiffre3d with chiffre1g and chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first ordering, with ties falling to chiffre1d first.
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
                    ' A fresh 1-or-2 draw per row, so the factors in different rows can appear in
                    ' different orders on the same sheet.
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

                ' The second row is filled only if the left-hand d neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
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


                ' The third row is filled only if the neighbour above was found; chiffre4b is
                ' shared with the first path but was set during this drop.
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

                ' The same "/" and disabling rules as in the first sheet apply to rows that have
                ' no neighbour.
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

                ' The multiplier labels follow the same rule: the first row always gets them, and
                ' the other rows get them only if their neighbour was found.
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

        ' The third path runs only when neither side snap worked. The tile goes below a placed
        ' tile, 53 pixels under it at the same Left, against that tile's b edge, which must give
        ' couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on the candidate's Top + 53 and its Left.
                                ' A candidate at Top 100, Left 60 and a drop at Top 160, Left 55
                                ' give 7 and -5, so the tile snaps to Top 153, Left 60.
                                If triangle40_6.Top - ctrl.Top - 53 <= 10 And triangle40_6.Top - ctrl.Top - 53 >= -10 And triangle40_6.Left - ctrl.Left <= 10 And triangle40_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle40_6.Top = ctrl.Top + 53
                                        triangle40_6.Left = ctrl.Left
                                        triangle40_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' After the snap, a tile exactly 30 pixels to the left with couleur 1 or 4 on its d
            ' edge fills the second row through chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle40_6.Left - 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' A tile exactly 30 pixels to the right with couleur 2 or 4 on its g edge fills the
            ' third row through chiffre4g and trh3. In this path the third row holds a side
            ' neighbour, not one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle40_6.Left + 30 = ctrl3.Left And triangle40_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' A final occupancy check for the spot under the neighbour, with the same
            ' self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6" Then
                                    triangle40_6.Enabled = True
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    triangle40_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the b value of the tile above (chiffre2b) with chiffre1h.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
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


                ' The second row pairs chiffre3d with chiffre1g, the same pairing as in the second
                ' path.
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


                ' The third row pairs chiffre4g with chiffre1d, guarded by trh3 even though this
                ' neighbour is beside the tile rather than above it.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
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


                ' Empty rows get "/" and disabled result boxes, exactly as in the other two
                ' sheets.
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

                ' Multiplier labels are applied to the rows in use only.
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

        ' If no path snapped, the tile returns to triangle40_1's position and stays visible and
        ' enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_6.Top = triangle40_1.Top
            triangle40_6.Left = triangle40_1.Left
        End If

        ' At most one snap flag can be 1, because each later path runs only when the earlier ones
        ' failed. Each successful drop therefore adds exactly one to compteurtriangle, and the new
        ' total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
