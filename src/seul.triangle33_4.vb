' Handles the release of the draggable tile triangle33_4 on Panel1: a right click swaps it for
' triangle33_5, and otherwise the tile is tried against placed odd-numbered tiles in three
' positions in turn (to their right, to their left, then below), snapping when it lies within 10
' pixels and the colour code of the touching side allows it. After a snap, exact neighbours on the
' other sides are checked the same way, and the placement is undone if the tile lands on a
' disabled even-numbered tile. Each successful placement opens a new calculseul form filled with
' number pairs built from this tile's fixed values and its neighbours' values, then increments the
' placement counter. Every rejection sends the tile back to triangle33_1's position. Shared fields
' carry data between this handler and couleur_triangle and chiffrage, so couleur1 or chiffre must
' be assigned before each of those calls.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over the tile. All rejection paths end with Exit Sub, so
    ''' the counter update at the end runs only for a drop that no check rejected.
    ''' </summary>
    Private Sub triangle33_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_4.MouseUpEvent
        ' Right button shows triangle33_5 in place of this tile, and the placement checks below do
        ' not run for the now hidden triangle33_4.
        If e.button = 2 Then

            triangle33_4.Visible = False

            triangle33_5.Visible = True

            ' BringToFront keeps the swapped-in tile above any panel controls that overlap it.
            triangle33_5.BringToFront()
            Exit Sub

        End If

        ' Only a left release clears _mouseDown. Any other button except the right one still goes
        ' through the placement checks below without clearing it.
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' The nine flags record which placement was made (trg1, trg2 or trg3) and which extra
        ' neighbours were found (trd and trh). They are reset on each release, so a previous drop
        ' cannot leave a stale result behind.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's fixed values: chiffre1g is paired with a tile on its left, chiffre1d with a
        ' tile on its right and chiffre1h with a tile above it when the calculation form is
        ' filled.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 9



        'triangle à gauche

        For a = 1 To 61

            ' Only suffixes 1, 3 and 5 are searched here, for indices 1 to 61. The even suffixes
            ' are used later, only for the overlap test.
            For b = 1 To 5 Step 2

                ' Builds a name such as triangle12_3 and scans Panel1.Controls for a control with
                ' exactly that name. A name with no matching control finds nothing and is skipped.
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles qualify, and this handler disables a tile when it
                        ' snaps, so disabled marks a placed tile. The dragged tile's top must also
                        ' be at least one tile height (triangle1_1.Height) above socle1's top,
                        ' otherwise this whole search finds nothing.
                        If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight-letter prefix, so triangle12_3
                            ' gives coul12_3d. The d suffix selects the side of the placed tile
                            ' that touches a tile sitting to its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, which is why couleur1 has
                            ' to be set just before it.
                            couleur_triangle()

                            ' Tolerance box of plus or minus 10 pixels around the slot 30 pixels
                            ' right of the placed tile. Example: a placed tile at Left 200, Top
                            ' 100 and a drop at Left 235, Top 95 give 235 - 230 = 5 and 95 - 100 =
                            ' -5, both in range, so the tile snaps to Left 230, Top 100.
                            If triangle33_4.Top - ctrl.Top <= 10 And triangle33_4.Top - ctrl.Top >= -10 And triangle33_4.Left - (ctrl.Left + 30) <= 10 And triangle33_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' Codes 3 and 4 are accepted on this side, and code 4 is accepted
                                ' on every side checked in this handler. Any other code sends the
                                ' tile home and ends the handler without trying the left or below
                                ' positions.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffred is read right after chiffrage, from the same coul
                                    ' name that was built for the placed tile.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping uses exact coordinates because the neighbour and
                                    ' overlap checks that follow compare positions with strict
                                    ' equality. Disabling the tile marks it as placed.
                                    triangle33_4.Top = ctrl.Top
                                    triangle33_4.Left = ctrl.Left + 30
                                    triangle33_4.Enabled = False

                                    ' Any later iterations of this loop measure from the snapped
                                    ' position, because Top and Left have already changed.
                                    trg1 = 1


                                Else
                                    ' Enabled is left unchanged here because the tile was not
                                    ' disabled on this path.
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next

            Next

        Next

        ' With the tile placed, look for a second placed tile exactly 30 pixels further right at
        ' the same height, whose g side faces this tile. No tolerance is used because the tile
        ' already sits on the grid.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle33_4.Left + 30 = ctrl2.Left And triangle33_4.Top = ctrl2.Top Then

                                    ' Codes 1 and 4 are accepted on this side. A mismatch undoes
                                    ' the whole placement and re-enables the tile so it can be
                                    ' dragged again, and no calculation form opens.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g is later paired with this tile's own
                                        ' chiffre1d.
                                        chiffre3g = chiffreg


                                        trd1 = 1


                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        triangle33_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If


                    Next

                Next

            Next

        End If

        ' Third side: a placed tile exactly 53 pixels above at the same Left, matched on its b
        ' side with codes 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()


                                If triangle33_4.Top - 53 = ctrl3.Top And triangle33_4.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()

                                        ' chiffre4b is a shared field that is not reset on
                                        ' release, but the form shows it only when trh1 is 1, so a
                                        ' value left from an earlier drop is never displayed.
                                        chiffre4b = chiffreb


                                        trh1 = 1


                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        triangle33_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If

        ' Overlap test on disabled tiles with suffixes 2, 4 and 6: if one sits at exactly this
        ' tile's position, the tile is re-enabled and sent home, and the handler ends before any
        ' form opens or the counter changes. It runs whether or not trg1 was set. triangle33_4 is
        ' excluded by name because it has an even suffix itself and is disabled after snapping.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then

                                triangle33_4.Enabled = True
                                triangle33_4.Top = triangle33_1.Top
                                triangle33_4.Left = triangle33_1.Left
                                triangle33_4.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next


        ' Each successful placement opens a new calculseul form, and this handler does not close
        ' forms opened on earlier drops.
        If trg1 = 1 Then

            Dim calcul1 As calculseul
            calcul1 = New calculseul
            calcul1.Show()
            ' Timer2 and valide are set in the same way on all three paths that open a form.
            Timer2.Enabled = True
            valide.Text = "1"

            ' The first pair is always the left neighbour's d value against this tile's chiffre1g.
            ' operation selects the sign and the order of the two operands.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the difference is never negative.
                ' With chiffre2d = 4 and chiffre1g = 6, the test 4 > 6 fails and the form shows 6
                ' - 4. Equal values take the Else branch, which yields the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d


                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2 because Rnd returns a value from 0 up to but not
                ' including 1. The result only decides which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, larger value first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' The second and third pairs are filled only when that neighbour was found. Missing
            ' ones are marked with slashes further down.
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
                    mul = Int((2 * Rnd()) + 1)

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


            ' The neighbour above supplies chiffre4b, which is paired with chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)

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

            ' A missing neighbour shows a slash in both operands and in its result, and that
            ' result field is disabled so nothing can be entered there.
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

            ' The total is disabled only when both extra pairs are missing, which leaves the first
            ' pair alone on the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, m1 and m2 are always set to nombrechiffre followed by "
            ' x", while m3 to m6 are set only for the pairs that exist.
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


        ' Second attempt, made only when the right-side snap did not happen: the tile is tried 30
        ' pixels left of a placed odd tile and matched on that tile's g side with codes 1 or 4.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Same 10-pixel box, centred 30 pixels left of the placed tile.
                                ' With the placed tile at Left 200, a drop at Left 175 gives 175 -
                                ' 170 = 5, so the tile snaps to Left 170.
                                If triangle33_4.Top - ctrl.Top <= 10 And triangle33_4.Top - ctrl.Top >= -10 And triangle33_4.Left - (ctrl.Left - 30) <= 10 And triangle33_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle33_4.Top = ctrl.Top
                                        triangle33_4.Left = ctrl.Left - 30
                                        triangle33_4.Enabled = False

                                        trg2 = 1

                                        ' gauche is set only on this path and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Exact neighbour 30 pixels further left whose d side faces this tile, accepted with
            ' codes 3 or 4. A mismatch re-enables the tile and sends it home.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle33_4.Left - 30 = ctrl2.Left And triangle33_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If


                        Next

                    Next

                Next

            End If


            ' Tile directly above, checked with the same rule as in the first path: b side, codes
            ' 2 or 4.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle33_4.Top - 53 = ctrl3.Top And triangle33_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()

                                            chiffre4b = chiffreb


                                            trh2 = 1


                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If


                        Next

                    Next

                Next


            End If


            ' Same overlap test as after the first path, now measured after the left-side snap.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                    triangle33_4.Enabled = True
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    triangle33_4.Enabled = True
                                    Exit Sub


                                End If
                            End If

                        End If
                    Next

                Next

            Next

            ' Here the first pair is the right neighbour's g value against this tile's chiffre1d,
            ' the sides reversed from the first path.
            If trg2 = 1 Then

                Dim calcul2 As calculseul
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)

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

                ' The second neighbour lies to the left, so its d value is paired with this tile's
                ' chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)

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


                ' The neighbour above is paired exactly as in the first path: chiffre4b against
                ' chiffre1h.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Slashes and disabled fields for missing neighbours follow the same rules as in
                ' the first form.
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


        ' Last attempt, made only when neither side snap happened: the tile is tried directly
        ' below a placed odd tile and matched on that tile's b side with codes 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' The Top difference minus 53 must lie within plus or minus 10. A
                                ' placed tile at Top 100 and a drop at Top 160 give 160 - 100 - 53
                                ' = 7, so the tile snaps to Top 153 at the placed tile's Left,
                                ' where Left is also allowed plus or minus 10.
                                If triangle33_4.Top - ctrl.Top - 53 <= 10 And triangle33_4.Top - ctrl.Top - 53 >= -10 And triangle33_4.Left - ctrl.Left <= 10 And triangle33_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()

                                        chiffre2b = chiffreb


                                        triangle33_4.Top = ctrl.Top + 53
                                        triangle33_4.Left = ctrl.Left
                                        triangle33_4.Enabled = False

                                        trg3 = 1


                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next


            ' Exact neighbour 30 pixels to the left, d side, accepted with codes 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle33_4.Left - 30 = ctrl2.Left And triangle33_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If


                        Next

                    Next

                Next

            End If

            ' Exact neighbour 30 pixels to the right, g side, accepted with codes 1 or 4. No tile
            ' above is searched on this path because the tile above is the one it snapped to.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle33_4.Left + 30 = ctrl3.Left And triangle33_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre4g = chiffreg


                                            trh3 = 1


                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If


                        Next

                    Next

                Next


            End If


            ' Same overlap test, measured after the snap below.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                    triangle33_4.Enabled = True
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    triangle33_4.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next

                Next

            Next


            ' Here the first pair is the upper tile's b value against this tile's chiffre1h.
            If trg3 = 1 Then

                Dim calcul3 As calculseul
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"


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
                    mul = Int((2 * Rnd()) + 1)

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

                ' The left neighbour pairs chiffre3d with chiffre1g, and the right neighbour
                ' further down pairs chiffre4g with chiffre1d.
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
                        mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Missing neighbours are marked and disabled exactly as in the other two forms.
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

        ' No snap happened on any side, so a drop that no earlier check rejected still returns
        ' home here. This covers drops below the socle1 limit and drops outside every tolerance
        ' box.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_4.Top = triangle33_1.Top
            triangle33_4.Left = triangle33_1.Left
        End If


        ' The counter counts successful placements only, and every early Exit Sub skips it. At
        ' most one of the three flags can be 1, since each later path requires the earlier flags
        ' to be 0.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
