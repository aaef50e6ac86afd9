' Handles the release of the draggable tile triangle23_6 on Panel1: a right release swaps it for
' triangle23_1, and any other release tries to snap it against tiles already placed. It tries
' three anchor positions in turn: to the right of a placed tile, to its left, then below it. Each
' time it checks the touching side's couleur, then the other neighbours, and sends the tile back
' to triangle23_1's position on any mismatch or overlap. On success it opens a calculseul form
' with one arithmetic row per touching pair, chosen by the shared operation value, and increments
' compteurtriangle. Placement state lives in Enabled = False on tiles and in shared fields.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse-up on triangle23_6. Control leaves early through Exit Sub on the right
    ''' button, on any couleur mismatch, or when the tile lands exactly on another placed
    ''' even-suffixed tile. Only a run that reaches the end can update the counter.
    ''' </summary>
    Private Sub triangle23_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_6.MouseUpEvent
        ' The right button hides this tile and brings triangle23_1 to the front in its place; the
        ' left button ends the drag. The snap logic below does not run after a right release.
        If (e.button = 2) Then
            triangle23_6.Visible = False
            triangle23_1.Visible = True
            triangle23_1.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. Other button values, such as a middle
        ' button, fall through to the snap logic with the flag unchanged.
        If (e.button = 1) Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they must be cleared here or a
        ' previous release's result would leak into this one. Per attempt 1, 2 or 3, trg records
        ' the anchor match, trd the first extra neighbour and trh the second.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's fixed numbers for its g, d and h sides. Each one becomes the
        ' second operand paired with the touching neighbour's number in the calculseul rows.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 8

        ' Attempt 1 looks for a placed tile that triangle23_6 can sit 30 px to the right of. Only
        ' odd-suffixed names from triangle1_1 to triangle61_5 are checked. Each name is matched by
        ' scanning every control of Panel1, so a name with no control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Builds names such as "triangle12_3" from the two loop counters.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a tile as already placed on the board. The Top
                        ' test allows a snap only while the tile's Top is more than
                        ' triangle1_1.Height above socle1.Top. For example, with socle1.Top 500
                        ' and a height of 50, only Tops below 450 qualify.
                        If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d". couleur_triangle is called with that
                            ' name in couleur1, and the code then tests couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' This is a window of ±10 px around the spot 30 px right of ctrl. With
                            ' ctrl at Left 100, Top 200, a drop with Left 120–140 and Top 190–210
                            ' matches and is snapped to Left 130, Top 200.
                            If triangle23_6.Top - ctrl.Top <= 10 And triangle23_6.Top - ctrl.Top >= -10 And (triangle23_6.Left - (ctrl.Left + 30) <= 10 And triangle23_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 2 or 4 is accepted on the anchor's d side. Any
                                ' other value sends the tile back and ends the handler without
                                ' opening an exercise.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the side name in chiffre. chiffred
                                    ' is read right after it and becomes row 1's number from the
                                    ' anchor.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle23_6.Top = ctrl.Top
                                    triangle23_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so searches like the
                                    ' ones in this handler count it. The loops keep running after
                                    ' a snap, and the remaining comparisons use the snapped
                                    ' position.
                                    triangle23_6.Enabled = False
                                    ' trg1 = 1 also keeps attempts 2 and 3 below from running.
                                    trg1 = 1
                                Else
                                    ' This rejection leaves Enabled untouched. The later neighbour
                                    ' rejections run after a snap has disabled the tile, so they
                                    ' also re-enable it.
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This second check of attempt 1 runs only after the tile has snapped. A placed tile
        ' exactly 30 px to the right at the same Top must show couleur 1 or 4 on its g side.
        ' Equality is exact here because the snap has already aligned triangle23_6 to the anchor's
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' For example, a tile snapped to Left 130, Top 200 matches only a
                                ' placed tile at Left 160, Top 200.
                                If triangle23_6.Left + 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g becomes the first operand of calculseul's
                                        ' second row, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap. The tile
                                        ' returns to triangle23_1's position and Enabled = True
                                        ' removes its placed mark, so no exercise is shown and the
                                        ' counter is not incremented.
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        triangle23_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This third check of attempt 1 looks for a placed tile exactly 53 px above this tile at
        ' the same Left, which must show couleur 3 or 4 on its b side. For example, a tile at Left
        ' 130, Top 200 looks for a tile at Left 130, Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle23_6.Top - 53 = ctrl3.Top And triangle23_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b is a shared field that attempt 2 also writes.
                                        ' Its value therefore comes from the latest matching check
                                        ' in this release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        triangle23_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'triangles vides
        For h = 1 To 61
            ' This overlap check covers even-suffixed tiles (_2, _4, _6). If a placed one occupies
            ' exactly the same Top and Left, the tile is sent back, re-enabled and the handler
            ' ends. It also runs when no anchor matched, and then only an exact match of the raw
            ' drop position triggers it, which also stops attempts 2 and 3 from running.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself, because
                            ' triangle23_6 has an even suffix and is disabled after a snap.
                            If (triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle23_6" Then
                                triangle23_6.Enabled = True
                                triangle23_6.Top = triangle23_1.Top
                                triangle23_6.Left = triangle23_1.Left
                                triangle23_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise is built only when the anchor matched. trd1 and trh1 decide whether rows 2
        ' and 3 get operands or "/" placeholders.
        If trg1 = 1 Then
            Dim calcul As calculseul
            ' A new calculseul form is created and shown on every successful release, and this
            ' handler keeps no reference to it after returning.
            calcul = New calculseul
            calcul.Show()
            ' operation selects the row's sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". Any other value leaves row 1's fields untouched. For 2 and 4 the larger operand
            ' is written first, so chiffre2d 5 with chiffre1g 7 shows 7 - 5.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' This comparison sets the operand order. Equal values take the Else branch, which
                ' puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is either 1 or 2 and picks which operand is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's g number (chiffre3g) with this tile's d
            ' number, using the same ordering rules as row 1.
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
                    ' Each row draws its own random order, so rows of one multiplication exercise
                    ' can differ in operand order.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the upper neighbour's b number (chiffre4b) with this tile's h number.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row without a matching neighbour shows "/" in its operands and result, and its
            ' result box is disabled so it cannot be edited.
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
            ' With neither extra neighbour only row 1 remains, so the total field is blanked with
            ' "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of an active row gets a label of
            ' nombrechiffre followed by " x". For example, nombrechiffre 10 shows "10 x". Rows
            ' filled with "/" keep their m labels unchanged.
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

        ''-----------------------------------------------------------------------''
        If trg1 = 0 Then

            'triangles gauche'
            For a = 1 To 61
                ' Attempt 2 runs only when attempt 1 found no anchor. It snaps the tile 30 px to
                ' the left of a placed tile whose g side shows couleur 1 or 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' For example, ctrl at Left 100, Top 200 accepts a drop with Left
                                ' 60–80 and Top 190–210 and snaps the tile to Left 70, Top 200.
                                If triangle23_6.Top - ctrl.Top <= 10 And triangle23_6.Top - ctrl.Top >= -10 And triangle23_6.Left - (ctrl.Left - 30) <= 10 And triangle23_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_6.Top = ctrl.Top
                                        triangle23_6.Left = ctrl.Left - 30
                                        triangle23_6.Enabled = False
                                        ' trg2 = 1 keeps attempt 3 from running.
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and this handler
                                        ' never clears it, so it stays 1 through later releases.
                                        gauche = 1
                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This second check of attempt 2 needs a placed tile exactly 30 px to the left,
            ' showing couleur 2 or 4 on its d side. Its number, chiffre3d, is paired with
            ' chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle23_6.Left - 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third check repeats attempt 1's upper-neighbour test: a tile 53 px above at the
            ' same Left must show couleur 3 or 4. It writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle23_6.Top - 53 = ctrl3.Top And triangle23_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangles vides
            For h = 1 To 61
                ' This is the same exact-overlap check as in attempt 1. After an attempt-2 snap it
                ' compares the snapped position, and otherwise the raw drop position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle23_6" Then
                                    triangle23_6.Enabled = True
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    triangle23_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's g number (chiffre2g) with this tile's d number. This
            ' mirrors attempt 1 with the sides swapped.
            If trg2 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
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
                    mul = Int(2 * Rnd() + 1)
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
                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this tile's g number,
                ' using the same ordering and random rules.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 again pairs the upper neighbour's chiffre4b with this tile's h number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Rows with no matching neighbour get "/" placeholders and a disabled result box,
                ' exactly as in attempt 1.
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
        ''-----------------------------------------------------------------------''
        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only when neither side anchor matched. It snaps the tile 53 px below
            ' a placed tile whose b side shows couleur 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' For example, ctrl at Left 100, Top 200 accepts Top 243–263 and
                                ' Left 90–110 and snaps the tile to Left 100, Top 253.
                                If (triangle23_6.Top - ctrl.Top - 53 <= 10 And triangle23_6.Top - ctrl.Top - 53 >= -10) And (triangle23_6.Left - ctrl.Left <= 10 And triangle23_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle23_6.Top = ctrl.Top + 53
                                        triangle23_6.Left = ctrl.Left
                                        triangle23_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left-neighbour check needs a tile exactly 30 px to the left with couleur 2 or 4
            ' on its d side. It gives chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle23_6.Left - 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-neighbour check needs a tile exactly 30 px to the right with couleur 1 or
            ' 4 on its g side. chiffre4g is paired with chiffre1d in row 3. There is no
            ' upper-neighbour check here because the anchor is itself the upper tile.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle23_6.Left + 30 = ctrl3.Left And triangle23_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangles vides
            For h = 1 To 61
                ' This is the same exact-overlap check on even-suffixed tiles, applied after the
                ' attempt-3 snap or to the raw drop position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle23_6" Then
                                    triangle23_6.Enabled = True
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    triangle23_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the upper anchor's b number (chiffre2b) with this tile's h number. Rows
            ' 2 and 3 use the left and right neighbours.
            If trg3 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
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
                    mul = Int(2 * Rnd() + 1)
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
                ' Row 2 pairs the left neighbour's chiffre3d with this tile's g number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 pairs the right neighbour's chiffre4g with this tile's d number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' A row without a matching neighbour is replaced by "/" and its result box
                ' disabled, and the total is disabled when both are missing.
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
        ' No attempt found an anchor, for example when the tile was dropped too close to socle1 or
        ' away from every placed tile. It goes back to triangle23_1's position, and Enabled was
        ' never cleared on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_6.Top = triangle23_1.Top
            triangle23_6.Left = triangle23_1.Left
        End If
        ' Only a release that reaches this point with an anchor counts, because every rejection
        ' above exits before it. compteur displays the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
