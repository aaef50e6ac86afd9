' Decides what happens when the mouse is released over tile triangle50_3 with any button but the
' right one: it tries to attach the tile to an already placed tile on Panel1, then opens a
' calculseul form whose rows pair the numbers on each touching edge. Three modes are tried in
' order: to the right of a placed tile, to its left, then on top of it. Each later mode runs only
' if the earlier ones did not snap, and each one snaps within 10 px before checking neighbours at
' exact positions. Colours and numbers are exchanged through shared fields: the code sets couleur1
' or chiffre, calls couleur_triangle or chiffrage, and then reads couleur or
' chiffreg/chiffred/chiffreh. A colour mismatch, or landing exactly on a placed odd-numbered tile,
' sends the tile back to triangle50_2's position and ends the handler. The shared operation value
' picks the sign for every row, and compteurtriangle counts successful attachments.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle50_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_3.MouseUpEvent
        ' With the right button, the tile is replaced on screen by triangle50_4. The checks below do
        ' not run for triangle50_3.
        If e.button = 2 Then
            triangle50_3.Visible = False
            triangle50_4.Visible = True
            triangle50_4.BringToFront()
            ' Leaving here also skips clearing _mouseDown and resetting the nine flags below, so
            ' they keep whatever the previous release left in them.
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button apart from the right one still
        ' runs all the checks below, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags start at 0 on each release. trg1, trg2 and trg3 record which attachment
        ' mode snapped the tile, and the trd and trh flags record whether a side neighbour and a
        ' lower neighbour were found for that mode. Every later block is gated on these values.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge numbers of triangle50_3 itself. As the calculseul rows built
        ' later show, chiffre1g is paired with a tile touching its left side, chiffre1d with one
        ' touching its right side and chiffre1b with one touching it from below.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 6
        ' First mode: attach to the right of a placed tile. Only names with an even second number
        ' are built (b is 2, 4, 6), from triangle1_2 to triangle61_6, so the tile never matches
        ' its own name here. Each name costs a full pass over Panel1.Controls, 183 passes per
        ' scan.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as placed when it is disabled. Only placed tiles whose Top
                        ' lies above socle1.Top minus one tile height, taken from triangle1_1, can
                        ' serve as the anchor for this snap.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, so for triangle12_4 couleur1 becomes "coul12_4d". The
                            ' suffix d is used for an edge facing a tile to its right, g for an
                            ' edge facing a tile to its left, and h for a tile lying directly
                            ' below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: on both axes the tile must lie within 10 px of the spot
                            ' 30 px to the right of the anchor. Example: an anchor at Left 100,
                            ' Top 200 and a tile dropped at Left 137, Top 195 give 137 - 130 = 7
                            ' and 195 - 200 = -5. Both are inside -10..10, so the tile snaps to
                            ' Left 130, Top 200.
                            If triangle50_3.Top - ctrl.Top <= 10 And triangle50_3.Top - ctrl.Top >= -10 And triangle50_3.Left - (ctrl.Left + 30) <= 10 And triangle50_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 1 and 4 are accepted on this edge. Any other value
                                ' on a nearby anchor sends the tile back and leaves the handler,
                                ' so the left and top modes are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage gets the same name that was built for couleur1,
                                    ' and chiffred is read after it returns. chiffre2d keeps the
                                    ' anchor's number for the first row of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact grid spot. The neighbour scans below
                                    ' depend on this because they compare positions with = rather
                                    ' than with a tolerance. Disabling the tile puts it in the
                                    ' state these scans treat as placed.
                                    triangle50_3.Top = ctrl.Top
                                    triangle50_3.Left = ctrl.Left + 30
                                    triangle50_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile was not disabled in this branch, so it goes back to
                                    ' triangle50_2's position still movable. No counter update or
                                    ' form happens.
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour check: a placed even-numbered tile exactly 30 px to the right, on the
        ' same Top. Unlike the anchor, it has no socle1 limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because the tile has just been snapped to
                                ' the anchor's grid. A neighbour even 1 px off is ignored rather
                                ' than rejected.
                                If triangle50_3.Left + 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                    ' The neighbour's left edge may have any colour from 1 to 4.
                                    ' Its number goes to chiffre3g, and trd1 marks the second form
                                    ' row as present.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the tile is moved back and also
                                        ' re-enabled, which undoes the disable done at the snap.
                                        ' The handler ends before any form is shown.
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        triangle50_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour check: a placed even-numbered tile exactly 53 px below, at the same
        ' Left. This handler uses 53 as the vertical step between a tile and the one under it,
        ' just as it uses 30 as the horizontal step.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle50_3.Top + 53 = ctrl3.Top And triangle50_3.Left = ctrl3.Left Then
                                    ' The lower neighbour's h edge must have colour 3 or 4. Its
                                    ' number goes to chiffre4h, and trh1 marks the third row as
                                    ' present.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        triangle50_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check on odd-numbered tiles, triangle1_1 to triangle61_5: if a placed one sits
        ' at exactly the same Top and Left, the spot is taken. This runs even when the first mode
        ' did not snap, so a tile resting exactly on an odd tile ends the handler before the left
        ' and top modes are tried. The name test keeps the tile from matching itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then
                                ' The tile is re-enabled because the first mode may have disabled
                                ' it while snapping.
                                triangle50_3.Enabled = True
                                triangle50_3.Top = triangle50_2.Top
                                triangle50_3.Left = triangle50_2.Left
                                triangle50_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul form is created and shown for this attachment. Row 1 holds the anchor
        ' pair, row 2 the right-neighbour pair and row 3 the lower-neighbour pair.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation sets the sign for every row: 1 is +, 2 is -, 3 is x and 4 is :. Any other
            ' value leaves that row's operands and sign as the form created them.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger number goes first. On a tie the else branch puts
                ' chiffre1g first. Example: an anchor number of 3 against chiffre1g 5 gives 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Because Rnd returns a value in [0,
                ' 1), Int(2 * Rnd() + 1) gives 1 or 2. The value 1 keeps the anchor's number first
                ' and 2 swaps the operands, so multiplication order varies between runs.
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
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's g number with chiffre1d, using the same
            ' ordering rules as the first row.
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
            ' The third row pairs the lower neighbour's h number with chiffre1b, again with the
            ' larger number first for - and :.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour gets "/" in both operands and in its result box, and that
            ' box is disabled. These lines run after the operation branches, so a missing row ends
            ' up showing only placeholders.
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
            ' total is disabled only when the tile touches nothing but its anchor, so a one-row
            ' form has no usable total.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each present row gets nombrechiffre followed by " x" in
            ' its m labels; for example, nombrechiffre 3 gives "3 x". Rows marked "/" keep their m
            ' labels as the form created them.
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


        ' Second mode, tried only when the first did not snap: attach to the left of a placed
        ' tile. It reads the anchor's g edge, accepting colours 1 to 4, and pairs it with
        ' chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100 gives a target of Left 70. A tile
                                ' at Left 64 gives 64 - 70 = -6, which is inside the window, so it
                                ' snaps to Left 70 on the anchor's Top.
                                If triangle50_3.Top - ctrl.Top <= 10 And triangle50_3.Top - ctrl.Top >= -10 And triangle50_3.Left - (ctrl.Left - 30) <= 10 And triangle50_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_3.Top = ctrl.Top
                                        triangle50_3.Left = ctrl.Left - 30
                                        triangle50_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this mode and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check: a placed even-numbered tile exactly 30 px to the left. Its d
            ' edge must be colour 1 or 4, and its number goes to chiffre3d, which is later paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' As in the first mode, this is an exact match, so it depends
                                    ' on the snap just made.
                                    If triangle50_3.Left - 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour check, the same as in the first mode: an exact match 53 px below
            ' with colour 3 or 4 sets chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle50_3.Top + 53 = ctrl3.Top And triangle50_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check as before; a match moves the tile back, re-enables it and
            ' ends the handler.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then
                                    triangle50_3.Enabled = True
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    triangle50_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form mirrors the first one with the sides swapped. Row 1 is the anchor's g
            ' number against chiffre1d, row 2 the left neighbour's d number against chiffre1g, and
            ' row 3 the lower neighbour against chiffre1b.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie for - or :, chiffre1d goes first.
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get the same "/" placeholders and disabled result boxes as in the
                ' first form.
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
                ' The m labels follow the same rule as the first form, keyed on trd2 and trh2.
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


        ' Third mode, tried only when neither side mode snapped: sit on top of a placed tile. The
        ' anchor lies 53 px lower at the same Left; its h edge must be colour 3 or 4, and its
        ' number is paired with chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300 gives a target of Top 247. A tile
                                ' at Top 255 gives 255 - 300 + 53 = 8, which is inside the window,
                                ' so it snaps to Top 247 and the anchor's Left.
                                If triangle50_3.Top - ctrl.Top + 53 <= 10 And triangle50_3.Top - ctrl.Top + 53 >= -10 And triangle50_3.Left - ctrl.Left <= 10 And triangle50_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is placed exactly 53 px above the anchor, which
                                        ' is the reverse of the lower-neighbour offset used in the
                                        ' other modes.
                                        triangle50_3.Top = ctrl.Top - 53
                                        triangle50_3.Left = ctrl.Left
                                        triangle50_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check for this mode: a tile exactly 30 px to the left must show
            ' colour 1 or 4 on its d edge. Its number goes to chiffre3d and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_3.Left - 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour check for this mode: a tile exactly 30 px to the right must show
            ' colour 1 to 4 on its g edge. Its number goes to chiffre3g, and it sets the same
            ' flag, trd3, as the left scan.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle50_3.Left + 30 = ctrl3.Left And triangle50_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check on odd-numbered tiles as in the other two modes.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then
                                    triangle50_3.Enabled = True
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    triangle50_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of this form is the anchor's h number against chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' When trd3 is 1, row 2 always pairs chiffre3d with chiffre1g.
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
                ' This handler only ever resets trh3 to 0, so in this mode row 3 and its m labels
                ' always get the "/" treatment below.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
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
                ' In this mode total is disabled whenever trd3 is 0, because trh3 stays 0.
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
        ' The later modes are gated on the earlier flags, so at most one mode succeeds per
        ' release. compteurtriangle therefore goes up by exactly one when the tile attaches, and
        ' compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then '--- pour pas trop cumuler les positions du triangle empele le triangle d'aller a droite sans qu'un autre triangle soit present au debut de l'operation.
            ' With no attachment, the tile returns to triangle50_2's position. Enabled is left
            ' unchanged here.
            triangle50_3.Top = triangle50_2.Top
            triangle50_3.Left = triangle50_2.Left
        End If

    End Sub

End Class
