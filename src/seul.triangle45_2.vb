' Handles the release of a draggable triangle tile. The right button swaps it for a sibling tile,
' while a drop tries to snap it beside or below a tile already placed on Panel1. Placed tiles are
' recognised by being disabled, and each candidate is found by building its name from two indices
' and scanning Panel1.Controls. Three placements are tried in a fixed order: right of a tile, left
' of a tile, then 53 px below one; once one snaps, exact-position checks look for up to two more
' neighbours, and an overlap check refuses an occupied spot. Each matched edge must pass a
' couleur_triangle check (couleur1 set first) and gives a number via chiffrage (chiffre set
' first); the number is paired with one of this tile's three fixed numbers in a new calculseul
' form, using the operator chosen by operation. Rejected drops return the tile to triangle45_1's
' position, and accepted ones increment compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Every rejection path puts the tile back at triangle45_1's Top and Left and exits early, so
    ''' the counter at the end moves only for drops that pass every check.
    ''' </summary>
    Private Sub triangle45_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_2.MouseUpEvent
        ' Button 2 swaps this tile for triangle45_3, brought to the front. The drop logic below does
        ' not run for triangle45_2.
        If e.button = 2 Then
            triangle45_2.Visible = False
            triangle45_3.Visible = True
            triangle45_3.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag by clearing _mouseDown; the placement logic below is not guarded
        ' by the button and runs for any value other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags record which placement snapped (trg1, trg2, trg3) and which extra neighbours
        ' were found for it (trd*, trh*); they are cleared first so results of an earlier drop
        ' cannot carry into this one.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the fixed numbers on this tile's three edges: chiffre1g pairs with a placed
        ' tile 30 px to its left, chiffre1d with one 30 px to its right, and chiffre1h with one 53
        ' px above it.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 2

        ' First attempt: place the tile 30 px to the right of a placed tile. Candidates are the
        ' odd-suffixed names triangle1_1 to triangle61_5 (suffixes 1, 3, 5), 183 names in all.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each built name is resolved by walking the whole of Panel1.Controls, and only an
                ' exact Name match is examined.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed tiles. The drop must also end
                        ' higher than socle1's Top minus one tile height (triangle1_1.Height), so
                        ' a tile released at or near the base is not snapped here.
                        If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and
                            ' returns the rest of the name; the 12 only caps the length. For
                            ' triangle12_3 this gives "12_3", so couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be assigned
                            ' before it. The d suffix selects the candidate's edge that faces a
                            ' tile placed to its right.
                            couleur_triangle()
                            ' Snaps within a 10 px box in both axes around the spot 30 px right of
                            ' the candidate. Example: a candidate at Left 100, Top 200 and the
                            ' tile at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5,
                            ' both within ±10, so it matches.
                            If triangle45_2.Top - ctrl.Top <= 10 And triangle45_2.Top - ctrl.Top >= -10 And triangle45_2.Left - (ctrl.Left + 30) <= 10 And triangle45_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 lets the tile join on this edge. Any other
                                ' value found inside the snap box rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must be set before chiffrage is called. Its result
                                    ' for a d edge is read from chiffred and kept as chiffre2d for
                                    ' row 1 of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping makes the position exact, which the later neighbour
                                    ' and overlap checks rely on because they compare with = and
                                    ' apply no tolerance.
                                    triangle45_2.Top = ctrl.Top
                                    triangle45_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, so from now on it
                                    ' qualifies in every scan that looks only at disabled
                                    ' controls.
                                    triangle45_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected edge: the tile goes back to where triangle45_1
                                    ' sits, nothing is counted and no form is shown.
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' Extra neighbour for the first attempt: a placed tile exactly 30 px to the right of the
        ' snapped tile, whose g edge must have couleur 2 or 4; its number pairs with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The exact match works because the tile was just snapped to the
                                ' candidate's offset. A neighbour a pixel off is simply not found,
                                ' and that does not reject the drop.
                                If triangle45_2.Left + 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after the snap also re-enables the tile,
                                        ' undoing the placed mark set in the first pass.
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Neighbour above: a placed tile exactly 53 px higher at the same Left. Its b edge is
        ' accepted for any couleur from 1 to 4, and its number goes to chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a tile snapped at Top 200, Left 130 pairs with a placed
                                ' tile at Top 147, Left 130.
                                If triangle45_2.Top - 53 = ctrl3.Top And triangle45_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check on the even-suffixed names (2, 4, 6): if another placed tile already sits
        ' exactly at the tile's position, the drop is refused. This check runs whether or not the
        ' first attempt snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle45_2 is itself one of these names and is disabled once
                            ' snapped, so it is excluded by name to keep it from matching itself.
                            If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                triangle45_2.Enabled = True
                                triangle45_2.Top = triangle45_1.Top
                                triangle45_2.Left = triangle45_1.Left
                                triangle45_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' A successful first attempt opens a new calculseul form with up to three calculations,
        ' one row for each matched edge.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' These two side effects happen only when a form is opened; rejected drops exit before
            ' reaching them.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the operator: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Addition lists the neighbour's number first.
            If operation = 1 Then    '+
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then           '-
                ' For subtraction the larger number goes first. Example: chiffre2d = 5 and
                ' chiffre1g = 2 give 5 - 2, while chiffre2d = 1 takes the else branch and gives 2
                ' - 1. Equal values also take the else branch, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then           'x
                ' Multiplication order is random, and Randomize reseeds the generator before each
                ' draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then           ':
                ' Division also puts the larger number first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found: chiffre3g pairs with
            ' chiffre1d under the same ordering rule for each operator.
            If trd1 = 1 Then
                If operation = 1 Then    '+
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then           '-
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then           'x
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then           ':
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
            ' Row 3 is for the neighbour above: chiffre4b pairs with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then    '+
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then           '-
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then           'x
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then           ':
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
            ' A missing neighbour leaves its row as "/" placeholders and disables that row's
            ' result control.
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
            ' With neither extra neighbour there is a single calculation, so the total control is
            ' also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the number slots of row 1, and of rows 2 and 3 only when
            ' their neighbour exists, get a prefix such as "3 x" for nombrechiffre = 3.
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
        ' Second attempt, tried only when the first did not snap: place the tile 30 px to the left
        ' of a placed tile, pairing with the candidate's g edge, which needs couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same 10 px box, now centred 30 px left of the
                                ' candidate. Example: a candidate at Left 100 and the tile at Left
                                ' 65 give 65 - 70 = -5, which matches.
                                If triangle45_2.Top - ctrl.Top <= 10 And triangle45_2.Top - ctrl.Top >= -10 And triangle45_2.Left - (ctrl.Left - 30) <= 10 And triangle45_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_2.Top = ctrl.Top
                                        triangle45_2.Left = ctrl.Left - 30
                                        triangle45_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Extra neighbour on the far side: a placed tile exactly 30 px further left on the
            ' same Top, whose d edge (couleur 1 or 4) pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_2.Left - 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The neighbour above uses the same rule as in the first attempt, and chiffre4b is
            ' reused for it.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle45_2.Top - 53 = ctrl3.Top And triangle45_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap refusal runs for the left-side placement, also when this attempt
            ' did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                    triangle45_2.Enabled = True
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    triangle45_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Form for the second attempt: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Operator and ordering rules are the same as for the first attempt, applied to
                ' chiffre2g and chiffre1d.
                If operation = 1 Then    '+
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then           '-
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then           'x
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then           ':
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 uses the extra left-hand neighbour found by exact position.
                If trd2 = 1 Then
                    If operation = 1 Then    '+
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then           '-
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then           'x
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then           ':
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
                ' Row 3 uses the neighbour above.
                If trh2 = 1 Then
                    If operation = 1 Then    '+
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then           '-
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then           'x
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then           ':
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
                ' Placeholder and disabling rules are the same as for the first attempt, driven by
                ' trd2 and trh2.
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
        ' Third attempt, only when neither side placement snapped: put the tile 53 px below a
        ' placed tile, pairing with its b edge, which accepts any couleur from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53 px offset is folded into the test. Example: a candidate
                                ' at Top 147 and the tile at Top 205 give 205 - 147 - 53 = 5,
                                ' within ±10; Left must also be within ±10 of the candidate.
                                If triangle45_2.Top - ctrl.Top - 53 <= 10 And triangle45_2.Top - ctrl.Top - 53 >= -10 And triangle45_2.Left - ctrl.Left <= 10 And triangle45_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile snaps to exactly 53 px below the candidate and
                                        ' to the candidate's Left.
                                        triangle45_2.Top = ctrl.Top + 53
                                        triangle45_2.Left = ctrl.Left
                                        triangle45_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Extra neighbour to the left: a placed tile at Left - 30 on the same Top, whose d
            ' edge (couleur 1 or 4) pairs with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_2.Left - 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Extra neighbour to the right at Left + 30, whose g edge needs couleur 2 or 4; its
            ' number chiffre4g goes to row 3 with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle45_2.Left + 30 = ctrl3.Left And triangle45_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap refusal runs for the placement below a tile.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                    triangle45_2.Enabled = True
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    triangle45_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Form for the third attempt: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then    '+
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then           '-
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then           'x
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then           ':
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 uses the left-hand neighbour.
                If trd3 = 1 Then
                    If operation = 1 Then    '+
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then           '-
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then           'x
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then           ':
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
                ' Row 3 uses the right-hand neighbour.
                If trh3 = 1 Then
                    If operation = 1 Then    '+
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then           '-
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then           'x
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then           ':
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
                ' Placeholder and disabling rules are the same as for the other attempts, driven
                ' by trd3 and trh3.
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
                ' The same prefix labelling applies, gated per row by trd3 and trh3.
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

        ' Nothing snapped, so the tile goes back to triangle45_1's position. Rejections inside the
        ' scans have already exited, so this covers drops that matched no candidate at all.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_2.Top = triangle45_1.Top
            triangle45_2.Left = triangle45_1.Left
        End If
        ' At most one of the three flags can be 1 here, because each later attempt runs only when
        ' the earlier ones did not snap. The count therefore rises by exactly one for each
        ' accepted drop and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
