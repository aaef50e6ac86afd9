' Handles the release of one draggable triangle tile on a board of triangle picture controls: it
' either swaps the tile for a sibling tile or tries to snap it against a tile already placed. It
' tries three attachments in order: to the right of a placed tile, to its left, then below it.
' Each attempt first snaps to a nearby target, then checks the two other neighbours at exact
' offsets of 30 pixels sideways or 53 pixels vertically. Side colours come from couleur_triangle
' through couleur1 and couleur, and numbers come from chiffrage through chiffre and chiffred,
' chiffreg or chiffreb, all held in shared variables, so each input must be set before its call. A
' colour mismatch or an occupied spot sends the tile back to triangle9_1's position; a success
' opens a calculseul form with up to three operations and increases the placed-tile counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle9_2. Apart from a right release, which only swaps
    ''' visibility, every path ends with the tile either snapped to exact target-aligned coordinates
    ''' or moved back to triangle9_1's position.
    ''' </summary>
    Private Sub triangle9_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_2.MouseUpEvent
        ' The right button swaps this tile for triangle9_3, and the placement logic below does not
        ' run after a right release.
        If e.button = 2 Then
            ' Only one of the two sibling tiles stays visible, and BringToFront keeps triangle9_3
            ' drawn above the other controls in the panel.
            triangle9_2.Visible = False
            triangle9_3.Visible = True
            triangle9_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other non-right button, such as the middle
        ' one, still falls through to the placement checks below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every attachment and neighbour flag starts at zero on each release. Number values left
        ' in the chiffre variables by an earlier drop are therefore shown only when this drop sets
        ' the matching flag again. The suffix 1, 2 or 3 tells which of the three attachment
        ' attempts found the match.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's fixed numbers for its three sides. chiffre1g (5) is paired with a
        ' number read from a neighbour's "d" side, chiffre1d (9) with a "g" side, and chiffre1h
        ' (4) with a "b" side.
        chiffre1g = 5
        chiffre1d = 9
        chiffre1h = 4
        ' Scans candidate targets named triangle1_1 to triangle61_5, using odd second indices only
        ' (1, 3, 5). Each name is matched against every control in Panel1 because the controls are
        ' looked up by name. A name with no control finds no match and is skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A target counts only when it is disabled, which is how this handler
                        ' marks a tile as placed when it snaps. The dropped tile's Top must also
                        ' be more than one tile height above socle1's Top; a drop lower than that
                        ' skips all snapping.
                        If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid takes the control's name from its ninth character, just after
                            ' "triangle". For example, "triangle12_3" gives "12_3", so couleur1
                            ' becomes "coul12_3d". The colour code for that side is then read from
                            ' couleur after couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Tests whether the tile lies within 10 pixels on both axes of the
                            ' slot just right of the target, which is 30 pixels past its Left at
                            ' the same Top. Example: a target at Left 100, Top 200 and a release
                            ' at Left 135, Top 195 give differences of 5 and -5, so the tile snaps
                            ' to Left 130, Top 200.
                            If triangle9_2.Top - ctrl.Top <= 10 And triangle9_2.Top - ctrl.Top >= -10 And triangle9_2.Left - (ctrl.Left + 30) <= 10 And triangle9_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 are accepted for a target's "d" side. Any
                                ' other code puts the tile back at triangle9_1's position and ends
                                ' the handler before any later check.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies exact coordinates so the neighbour tests
                                    ' below can use equality. Disabling the tile is what the
                                    ' Enabled = False tests in these scans treat as placed. The
                                    ' scan keeps going after a match and then compares against the
                                    ' snapped position.
                                    triangle9_2.Top = ctrl.Top
                                    triangle9_2.Left = ctrl.Left + 30
                                    triangle9_2.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next ctrl
            Next b
        Next a
        ' With the tile placed right of a target, this looks for a second placed tile exactly 30
        ' pixels further right at the same Top. That tile's "g" side must carry code 3 or 4;
        ' otherwise the tile is returned to triangle9_1's position and re-enabled.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality works here only because the tile was just snapped
                                ' to target-aligned coordinates. A neighbour sitting even one
                                ' pixel off that grid is not seen.
                                If triangle9_2.Left + 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffreg holds the number chiffrage produced for the "g"
                                        ' entry named in chiffre. It is kept in chiffre3g for the
                                        ' second row of the form, paired with this tile's
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        triangle9_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Checks the slot exactly 53 pixels above the tile at the same Left and reads that tile's
        ' "b" side, which must carry code 2 or 4. A match stores its number in chiffre4b for the
        ' third row, paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle9_2.Top - 53 = ctrl3.Top And triangle9_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        triangle9_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' Occupancy check against tiles with even second indices (2, 4, 6). If one of them is
        ' disabled at exactly the same Top and Left, the spot is taken: the tile is re-enabled,
        ' returned to triangle9_1's position, and the handler ends without opening a form. This
        ' check runs whatever trg1 is, so when nothing snapped it tests the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile from matching itself, since after
                            ' snapping it is disabled and sits at exactly the tested position.
                            If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                triangle9_2.Enabled = True
                                triangle9_2.Top = triangle9_1.Top
                                triangle9_2.Left = triangle9_1.Left
                                triangle9_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' The right-side attachment succeeded, so a new calculseul form is shown and filled with
        ' one row per matched pair. Row 1 is always filled; rows 2 and 3 are filled only when trd1
        ' or trh1 is set. operation picks the sign written: 1 gives "+", 2 gives "-", 3 gives "x",
        ' 4 gives ":". Any other value leaves that row's operands and sign unset.
        If trg1 = 1 Then 'ligne de la gauche

            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the operand that compares greater is written first. With
                ' chiffre2d 3 and chiffre1g 5, the row reads 5 - 3 rather than 3 - 5. Equal values
                ' take the Else branch, which gives the same pair either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and Rnd lies in [0, 1), so 2 * Rnd() + 1 lies
                ' in [1, 3). Int then yields 1 or 2 with even odds: 1 keeps the neighbour's number
                ' first, and 2 puts this tile's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's "g" number with this tile's chiffre1d,
            ' using the same ordering rules per sign as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's "b" number with this tile's chiffre1h,
            ' again with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If

                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" and has its result field disabled. The
            ' total is blanked and disabled only when both extra rows are missing, so it stays
            ' active whenever at least two rows are filled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m fields of each filled row get nombrechiffre
            ' followed by " x"; for example, nombrechiffre 10 gives "10 x". Rows left as "/" keep
            ' their m fields untouched.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        ElseIf trg1 = 0 Then 'triangle de gauche
            ' Left-side attempt, reached only when the first scan snapped nothing. The tile is
            ' tested against the slot 30 pixels left of each placed target, reading that target's
            ' "g" side, which must carry code 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Uses the same plus or minus 10 pixel window as the first
                                ' attempt, but centred on ctrl.Left - 30. With a target at Left
                                ' 100, Top 200, a release at Left 65, Top 208 differs by -5 and 8,
                                ' so the tile snaps to Left 70, Top 200.
                                If triangle9_2.Top - ctrl.Top <= 10 And triangle9_2.Top - ctrl.Top >= -10 And triangle9_2.Left - (ctrl.Left - 30) <= 10 And triangle9_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_2.Top = ctrl.Top
                                        triangle9_2.Left = ctrl.Left - 30
                                        triangle9_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never cleared by
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl
                Next b
            Next a

            ' Looks for a placed tile exactly 30 pixels further left, whose "d" side must carry
            ' code 1 or 4. A match fills chiffre3d for the second row, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle9_2.Left - 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Same check above the tile as in the first attempt; on success it writes chiffre4b
            ' and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle9_2.Top - 53 = ctrl3.Top And triangle9_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Repeats the occupancy check for the left-side placement. When trg1 is 0, the earlier
            ' pass already tested the unsnapped position, and this pass sees the snapped one.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                    triangle9_2.Enabled = True
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    triangle9_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Builds the form for the left-side attachment. The tile's right side now faces the
            ' target, so the first row pairs chiffre2g with chiffre1d, and the second row pairs
            ' chiffre3d with chiffre1g.
            If trg2 = 1 Then 'ligne de la gauche
                Dim calculseul2 As New calculseul()
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' The third row reads chiffre4b and chiffre1h exactly as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If


                ' Same "/" and disabling rules as the first form, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Below attempt, run only when neither side attempt snapped. The tile must be within 10
        ' pixels of the spot 53 pixels under a placed target at the same Left, and that target's
        ' "b" side must carry code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then 'triangle de droite
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' ctrl.Top + 53 is the expected Top. A target at Top 100, Left 40
                                ' and a release at Top 160, Left 45 give 160 - 100 - 53 = 7 and 5,
                                ' both inside the window, so the tile snaps to Top 153, Left 40.
                                If triangle9_2.Top - ctrl.Top - 53 <= 10 And triangle9_2.Top - ctrl.Top - 53 >= -10 And triangle9_2.Left - ctrl.Left <= 10 And triangle9_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle9_2.Top = ctrl.Top + 53
                                        triangle9_2.Left = ctrl.Left
                                        triangle9_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl
                Next b
            Next a

            ' After snapping below, reads the left neighbour at exactly 30 pixels; its "d" side
            ' must carry code 1 or 4, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle9_2.Left - 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Reads the right neighbour at exactly 30 pixels; its "g" side must carry code 3 or 4,
            ' and its number goes to chiffre4g for the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle9_2.Left + 30 = ctrl3.Left And triangle9_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Occupancy check for the below placement. When both side attempts failed, this is the
            ' third time the check runs on one release.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                    triangle9_2.Enabled = True
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    triangle9_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Third form. The first row pairs the target's "b" number, chiffre2b, with this tile's
            ' chiffre1h. The side rows pair chiffre3d with chiffre1g and chiffre4g with chiffre1d,
            ' the same pairings as in the left-side form.
            If trg3 = 1 Then 'ligne de la gauche
                Dim calculseul3 As New calculseul()
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No attempt snapped, so the tile returns to triangle9_1's position. It was not disabled
        ' on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_2.Top = triangle9_1.Top
            triangle9_2.Left = triangle9_1.Left
        End If
        ' One successful attachment counts as one tile, however many neighbour rows matched. The
        ' running total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
