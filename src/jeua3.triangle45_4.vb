' Handles the release of one draggable tile on a triangle puzzle board. A right release swaps in a
' sibling tile. A left release tries to lock the tile against an already placed tile, checks the
' other tiles that touch it, and opens a calculseul form that pairs the numbers on each touching
' side under the current operation. Placement is tried in three stages: to the right of a placed
' tile, then to its left, then below it. A later stage runs only when the earlier ones found no
' anchor. Data passes through class-level fields: couleur1 and chiffre are set before
' couleur_triangle() and chiffrage() run, and couleur, chiffred, chiffreg and chiffreb are read
' right after.
Imports System.Math

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Stage 2 runs only when stage 1 found no anchor, and stage 3 only when neither did, so at
    ''' most one calculseul form opens per release. Every Exit Sub happens before a form is created
    ''' and before the counter at the end, so a rejected drop shows no form and leaves
    ''' compteurtriangle unchanged.
    ''' </summary>
    Private Sub triangle45_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_4.MouseUpEvent
        ' All three variables are typed calculseul, one per stage. Only the variable of the stage
        ' that found an anchor is ever assigned.
        Dim monFormulaire, monFormulaire2, monFormulaire3 As calculseul
        ' Right button swaps this tile for triangle45_5 and brings it to the front. The placement
        ' checks below do not run after a right release.
        If e.button = 2 Then
            triangle45_4.Visible = False
            triangle45_5.Visible = True
            triangle45_5.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            ' Only button 1 clears _mouseDown. A release with any other button except 2 still runs
            ' the placement checks below and leaves _mouseDown as it was.
            _mouseDown = False
        End If
        ' These nine flags are not declared in this method, so they keep values from the previous
        ' release and must be cleared first. Per stage (1, 2, 3), trg marks the anchor found, trd
        ' the second touching tile and trh the third.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed side values of this tile: 8 on its g side and 2 on its d and h sides. Each is
        ' paired in the form with the number on the touching side of a neighbour.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 2
        ' Stage 1 looks for a placed tile with suffix 1, 3 or 5, such as triangle7_3, that this
        ' tile was dropped just to the right of. Tiles count as placed when disabled, since a
        ' successful snap disables them. Each built name is compared against every control in
        ' Panel1, so the scan is 61 x 3 passes over the panel.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A drop is accepted only when the tile's Top sits above socle1 by more
                        ' than one tile height (triangle1_1.Height). Lower drops are never snapped
                        ' in this stage, and the later neighbour scans have no such guard.
                        If ctrl.Enabled = False And triangle45_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. couleur is read after
                            ' couleur_triangle() runs on that name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: on each axis the drop must lie within 10 px of the slot
                            ' 30 px right of the placed tile. Example: a placed tile at Left 80,
                            ' Top 200 and a drop at Left 112, Top 205 give offsets 2 and 5, so the
                            ' tile snaps to Left 110, Top 200.
                            If triangle45_4.Top - ctrl.Top <= 10 And triangle45_4.Top - ctrl.Top >= -10 And triangle45_4.Left - (ctrl.Left + 30) <= 10 And triangle45_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side of the anchor accepts only colour codes 2 and 4. Any
                                ' other code sends the tile back to triangle45_1's position and
                                ' ends the release.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters because the neighbour
                                    ' checks below compare positions with exact equality.
                                    triangle45_4.Top = ctrl.Top
                                    triangle45_4.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, so it becomes an anchor
                                    ' candidate in later scans that test Enabled = False.
                                    triangle45_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the tile returns to triangle45_1's position
                                    ' before the release ends.
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Second neighbour in stage 1 is a placed tile exactly 30 px further right on the same
        ' Top. Example: snapped at Left 110, Top 200, it is found only at Left 140, Top 200. A
        ' tile off by even one pixel is not seen.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is read on its g side, which faces this tile's d
                                ' side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle45_4.Left + 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                    ' Codes 1 to 4 are accepted here. Any other code undoes the
                                    ' snap and re-enables the tile so it can be dragged again.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        triangle45_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour: a placed tile whose Top is 53 px above this one at the same Left.
        ' Example: at Top 200 it must sit at Top 147. Its b side meets this tile's h side.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle45_4.Top - 53 = ctrl3.Top And triangle45_4.Left = ctrl3.Left Then
                                    ' Only codes 1 and 4 are accepted on a b side, both here and
                                    ' in the later stages.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        triangle45_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: a placed tile with suffix 2, 4 or 6 at exactly this position means the
        ' slot is already taken. The name test skips triangle45_4 itself, because after a snap it
        ' is disabled and would always match its own position. This check runs even when no anchor
        ' was found, using the unchanged drop position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                triangle45_4.Enabled = True

                                ' On overlap the tile goes back and is re-enabled, and the release
                                ' ends before any form or counter change.
                                triangle45_4.Top = triangle45_1.Top
                                triangle45_4.Left = triangle45_1.Left
                                triangle45_4.Enabled = True

                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Stage 1 form: each line pairs a neighbour's number with one of this tile's side numbers,
        ' and the sign comes from operation.
        If trg1 = 1 Then
            monFormulaire = New calculseul()
            monFormulaire.Show()
            ' operation 1 adds in fixed order, 2 and 4 put the larger number first, and 3 orders
            ' the pair at random.
            If operation = 1 Then
                monFormulaire.chiffre1.Text = chiffre2d
                monFormulaire.chiffre2.Text = chiffre1g
                monFormulaire.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    monFormulaire.chiffre1.Text = chiffre2d
                    monFormulaire.chiffre2.Text = chiffre1g
                Else
                    monFormulaire.chiffre1.Text = chiffre1g
                    monFormulaire.chiffre2.Text = chiffre2d
                End If
                monFormulaire.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2. Example: Rnd 0.7 gives Int(2.4) = 2, which puts this tile's number
                ' first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    monFormulaire.chiffre1.Text = chiffre2d
                    monFormulaire.chiffre2.Text = chiffre1g
                Else
                    monFormulaire.chiffre1.Text = chiffre1g
                    monFormulaire.chiffre2.Text = chiffre2d
                End If
                monFormulaire.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    monFormulaire.chiffre1.Text = chiffre2d
                    monFormulaire.chiffre2.Text = chiffre1g
                Else
                    monFormulaire.chiffre1.Text = chiffre1g
                    monFormulaire.chiffre2.Text = chiffre2d
                End If
                monFormulaire.signe1.Text = ":"
            End If


            If trd1 = 1 Then
                If operation = 1 Then
                    monFormulaire.chiffre3.Text = chiffre3g
                    ' The neighbour's g number is paired with this tile's d value.
                    monFormulaire.chiffre4.Text = chiffre1d
                    monFormulaire.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        monFormulaire.chiffre3.Text = chiffre3g
                        monFormulaire.chiffre4.Text = chiffre1d
                    Else
                        monFormulaire.chiffre3.Text = chiffre1d
                        monFormulaire.chiffre4.Text = chiffre3g
                    End If
                    monFormulaire.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        monFormulaire.chiffre3.Text = chiffre3g
                        monFormulaire.chiffre4.Text = chiffre1d
                    Else
                        monFormulaire.chiffre3.Text = chiffre1d
                        monFormulaire.chiffre4.Text = chiffre3g
                    End If
                    monFormulaire.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        monFormulaire.chiffre3.Text = chiffre3g
                        monFormulaire.chiffre4.Text = chiffre1d
                    Else
                        monFormulaire.chiffre3.Text = chiffre1d
                        monFormulaire.chiffre4.Text = chiffre3g
                    End If
                    monFormulaire.signe2.Text = ":"
                End If

            End If


            If trh1 = 1 Then
                If operation = 1 Then
                    monFormulaire.chiffre5.Text = chiffre4b
                    monFormulaire.chiffre6.Text = chiffre1h
                    monFormulaire.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        monFormulaire.chiffre5.Text = chiffre4b
                        monFormulaire.chiffre6.Text = chiffre1h
                    Else
                        monFormulaire.chiffre5.Text = chiffre1h
                        monFormulaire.chiffre6.Text = chiffre4b
                    End If
                    monFormulaire.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        monFormulaire.chiffre5.Text = chiffre4b
                        monFormulaire.chiffre6.Text = chiffre1h
                    Else
                        monFormulaire.chiffre5.Text = chiffre1h
                        monFormulaire.chiffre6.Text = chiffre4b
                    End If
                    monFormulaire.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        monFormulaire.chiffre5.Text = chiffre4b
                        monFormulaire.chiffre6.Text = chiffre1h
                    Else
                        monFormulaire.chiffre5.Text = chiffre1h
                        monFormulaire.chiffre6.Text = chiffre4b
                    End If
                    monFormulaire.signe3.Text = ":"
                End If

            End If
            ' Lines without a matched neighbour show "/" in both operands and the result, and
            ' their result box is disabled.
            If trd1 = 0 Then
                monFormulaire.chiffre3.Text = "/"
                monFormulaire.chiffre4.Text = "/"
                monFormulaire.resultat2.Text = "/"
                monFormulaire.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                monFormulaire.chiffre5.Text = "/"
                monFormulaire.chiffre6.Text = "/"
                monFormulaire.resultat3.Text = "/"
                monFormulaire.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra lines are missing, which leaves just the
            ' anchor pair.
            If trd1 = 0 And trh1 = 0 Then
                monFormulaire.total.Text = "/"
                monFormulaire.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" goes beside both operands
            ' of each filled line. m1 and m2 are always set; m3 to m6 only for matched lines.
            If chiffremultiple = 1 Then
                monFormulaire.m1.Text = nombrechiffre & " x"
                monFormulaire.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    monFormulaire.m3.Text = nombrechiffre & " x"
                    monFormulaire.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    monFormulaire.m5.Text = nombrechiffre & " x"
                    monFormulaire.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Stage 2, run only without a stage 1 anchor, tries the slot 30 px left of a placed tile.
        ' It reads that tile's g side, which accepts codes 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a placed tile at Left 80, Top 200 and a drop at Left
                                ' 45, Top 195. Then 45 - 50 = -5 and 195 - 200 = -5 are both
                                ' within 10, so the tile snaps to Left 50, Top 200.
                                If triangle45_4.Top - ctrl.Top <= 10 And triangle45_4.Top - ctrl.Top >= -10 And triangle45_4.Left - (ctrl.Left - 30) <= 10 And triangle45_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_4.Top = ctrl.Top
                                        triangle45_4.Left = ctrl.Left - 30
                                        triangle45_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this stage.
                                        gauche = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Second neighbour in stage 2: a placed tile exactly 30 px left of the snapped
            ' position, read on its d side with codes 2 or 4. Example: snapped at Left 50, it must
            ' be at Left 20.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_4.Left - 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Third neighbour works as in stage 1: the tile 53 px above, on its b side. This stage
            ' reuses chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle45_4.Top - 53 = ctrl3.Top And triangle45_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as stage 1, checked at the stage 2 position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                    triangle45_4.Enabled = True
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    triangle45_4.Enabled = True
                                    Exit Sub
                                End If
                            End If


                        End If
                    Next
                Next
            Next

            ' Stage 2 pairs mirror stage 1: the anchor's g number with chiffre1d, the left
            ' neighbour's d number with chiffre1g, and the tile above with chiffre1h.
            If trg2 = 1 Then
                monFormulaire2 = New calculseul()
                monFormulaire2.Show()
                If operation = 1 Then
                    monFormulaire2.chiffre1.Text = chiffre2g
                    monFormulaire2.chiffre2.Text = chiffre1d
                    monFormulaire2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first again for subtraction; division below follows the same rule.
                    If chiffre2g > chiffre1d Then
                        monFormulaire2.chiffre1.Text = chiffre2g
                        monFormulaire2.chiffre2.Text = chiffre1d
                    Else
                        monFormulaire2.chiffre1.Text = chiffre1d
                        monFormulaire2.chiffre2.Text = chiffre2g
                    End If
                    monFormulaire2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        monFormulaire2.chiffre1.Text = chiffre2g
                        monFormulaire2.chiffre2.Text = chiffre1d
                    Else
                        monFormulaire2.chiffre1.Text = chiffre1d
                        monFormulaire2.chiffre2.Text = chiffre2g
                    End If
                    monFormulaire2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        monFormulaire2.chiffre1.Text = chiffre2g
                        monFormulaire2.chiffre2.Text = chiffre1d
                    Else
                        monFormulaire2.chiffre1.Text = chiffre1d
                        monFormulaire2.chiffre2.Text = chiffre2g
                    End If
                    monFormulaire2.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        monFormulaire2.chiffre3.Text = chiffre3d
                        monFormulaire2.chiffre4.Text = chiffre1g
                        monFormulaire2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            monFormulaire2.chiffre3.Text = chiffre3d
                            monFormulaire2.chiffre4.Text = chiffre1g
                        Else
                            monFormulaire2.chiffre3.Text = chiffre1g
                            monFormulaire2.chiffre4.Text = chiffre3d
                        End If
                        monFormulaire2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            monFormulaire2.chiffre3.Text = chiffre3d
                            monFormulaire2.chiffre4.Text = chiffre1g
                        Else
                            monFormulaire2.chiffre3.Text = chiffre1g
                            monFormulaire2.chiffre4.Text = chiffre3d
                        End If
                        monFormulaire2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            monFormulaire2.chiffre3.Text = chiffre3d
                            monFormulaire2.chiffre4.Text = chiffre1g
                        Else
                            monFormulaire2.chiffre3.Text = chiffre1g
                            monFormulaire2.chiffre4.Text = chiffre3d
                        End If
                        monFormulaire2.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        monFormulaire2.chiffre5.Text = chiffre4b
                        monFormulaire2.chiffre6.Text = chiffre1h
                        monFormulaire2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            monFormulaire2.chiffre5.Text = chiffre4b
                            monFormulaire2.chiffre6.Text = chiffre1h
                        Else
                            monFormulaire2.chiffre5.Text = chiffre1h
                            monFormulaire2.chiffre6.Text = chiffre4b
                        End If
                        monFormulaire2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            monFormulaire2.chiffre5.Text = chiffre4b
                            monFormulaire2.chiffre6.Text = chiffre1h
                        Else
                            monFormulaire2.chiffre5.Text = chiffre1h
                            monFormulaire2.chiffre6.Text = chiffre4b
                        End If
                        monFormulaire2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            monFormulaire2.chiffre5.Text = chiffre4b
                            monFormulaire2.chiffre6.Text = chiffre1h
                        Else
                            monFormulaire2.chiffre5.Text = chiffre1h
                            monFormulaire2.chiffre6.Text = chiffre4b
                        End If
                        monFormulaire2.signe3.Text = ":"
                    End If

                End If
                ' Missing lines are blanked with "/" exactly as in stage 1.
                If trd2 = 0 Then
                    monFormulaire2.chiffre3.Text = "/"
                    monFormulaire2.chiffre4.Text = "/"
                    monFormulaire2.resultat2.Text = "/"
                    monFormulaire2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    monFormulaire2.chiffre5.Text = "/"
                    monFormulaire2.chiffre6.Text = "/"
                    monFormulaire2.resultat3.Text = "/"
                    monFormulaire2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    monFormulaire2.total.Text = "/"
                    monFormulaire2.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as stage 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    monFormulaire2.m1.Text = nombrechiffre & " x"
                    monFormulaire2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        monFormulaire2.m3.Text = nombrechiffre & " x"
                        monFormulaire2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        monFormulaire2.m5.Text = nombrechiffre & " x"
                        monFormulaire2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Stage 3, run only when neither side anchor was found, tries the slot 53 px directly
        ' below a placed tile. It reads that tile's b side with codes 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a placed tile at Top 200, Left 80 and a drop at Top
                                ' 258, Left 85. Then 258 - 200 - 53 = 5 and 85 - 80 = 5, so the
                                ' tile snaps to Top 253, Left 80.
                                If triangle45_4.Top - ctrl.Top - 53 <= 10 And triangle45_4.Top - ctrl.Top - 53 >= -10 And triangle45_4.Left - ctrl.Left <= 10 And triangle45_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle45_4.Top = ctrl.Top + 53
                                        triangle45_4.Left = ctrl.Left
                                        triangle45_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' With the anchor above, the other two checks are the side tiles. This one is 30 px
            ' left, on its d side, with codes 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_4.Left - 30 = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd3 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle45_4.Left + 30 = ctrl3.Left And triangle45_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard, checked at the stage 3 position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                    triangle45_4.Enabled = True
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    triangle45_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                monFormulaire3 = New calculseul()
                monFormulaire3.Show()
                If operation = 1 Then
                    monFormulaire3.chiffre1.Text = chiffre2b
                    monFormulaire3.chiffre2.Text = chiffre1h
                    monFormulaire3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        monFormulaire3.chiffre1.Text = chiffre2b
                        monFormulaire3.chiffre2.Text = chiffre1h
                    Else
                        monFormulaire3.chiffre1.Text = chiffre1h
                        monFormulaire3.chiffre2.Text = chiffre2b
                    End If
                    monFormulaire3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        monFormulaire3.chiffre1.Text = chiffre2b
                        monFormulaire3.chiffre2.Text = chiffre1h
                    Else
                        monFormulaire3.chiffre1.Text = chiffre1h
                        monFormulaire3.chiffre2.Text = chiffre2b
                    End If
                    monFormulaire3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        monFormulaire3.chiffre1.Text = chiffre2b
                        monFormulaire3.chiffre2.Text = chiffre1h
                    Else
                        monFormulaire3.chiffre1.Text = chiffre1h
                        monFormulaire3.chiffre2.Text = chiffre2b
                    End If
                    monFormulaire3.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        monFormulaire3.chiffre3.Text = chiffre3d
                        monFormulaire3.chiffre4.Text = chiffre1g
                        monFormulaire3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            monFormulaire3.chiffre3.Text = chiffre3d
                            monFormulaire3.chiffre4.Text = chiffre1g
                        Else
                            monFormulaire3.chiffre3.Text = chiffre1g
                            monFormulaire3.chiffre4.Text = chiffre3d
                        End If
                        monFormulaire3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            monFormulaire3.chiffre3.Text = chiffre3d
                            monFormulaire3.chiffre4.Text = chiffre1g
                        Else
                            monFormulaire3.chiffre3.Text = chiffre1g
                            monFormulaire3.chiffre4.Text = chiffre3d
                        End If
                        monFormulaire3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            monFormulaire3.chiffre3.Text = chiffre3d
                            monFormulaire3.chiffre4.Text = chiffre1g
                        Else
                            monFormulaire3.chiffre3.Text = chiffre1g
                            monFormulaire3.chiffre4.Text = chiffre3d
                        End If
                        monFormulaire3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        monFormulaire3.chiffre5.Text = chiffre4g
                        monFormulaire3.chiffre6.Text = chiffre1d
                        monFormulaire3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            monFormulaire3.chiffre5.Text = chiffre4g
                            monFormulaire3.chiffre6.Text = chiffre1d
                        Else
                            monFormulaire3.chiffre5.Text = chiffre1d
                            monFormulaire3.chiffre6.Text = chiffre4g
                        End If
                        monFormulaire3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            monFormulaire3.chiffre5.Text = chiffre4g
                            monFormulaire3.chiffre6.Text = chiffre1d
                        Else
                            monFormulaire3.chiffre5.Text = chiffre1d
                            monFormulaire3.chiffre6.Text = chiffre4g
                        End If
                        monFormulaire3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            monFormulaire3.chiffre5.Text = chiffre4g
                            monFormulaire3.chiffre6.Text = chiffre1d
                        Else
                            monFormulaire3.chiffre5.Text = chiffre1d
                            monFormulaire3.chiffre6.Text = chiffre4g
                        End If
                        monFormulaire3.signe3.Text = ":"
                    End If
                End If

                ' Missing lines are blanked as in the other stages.
                If trd3 = 0 Then
                    monFormulaire3.chiffre3.Text = "/"
                    monFormulaire3.chiffre4.Text = "/"
                    monFormulaire3.resultat2.Text = "/"
                    monFormulaire3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    monFormulaire3.chiffre5.Text = "/"
                    monFormulaire3.chiffre6.Text = "/"
                    monFormulaire3.resultat3.Text = "/"
                    monFormulaire3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    monFormulaire3.total.Text = "/"
                    monFormulaire3.total.Enabled = False
                End If
                ' Multiplier labels are keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    monFormulaire3.m1.Text = nombrechiffre & " x"
                    monFormulaire3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        monFormulaire3.m3.Text = nombrechiffre & " x"
                        monFormulaire3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        monFormulaire3.m5.Text = nombrechiffre & " x"
                        monFormulaire3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No stage found an anchor, so the tile returns to triangle45_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_4.Top = triangle45_1.Top
            triangle45_4.Left = triangle45_1.Left
        End If
        ' The counter rises by one for each release that anchored the tile, and compteur displays
        ' it. Releases that ended early through Exit Sub never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
