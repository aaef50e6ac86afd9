' Handles the mouse release on tile triangle55_4 in Panel1. It tries to snap the tile next to a
' tile that is already placed (disabled), checks the colours of the touching edges, and then opens
' a calculseul form with one arithmetic row for each matched edge. Three placement attempts run in
' order: to the right of a placed tile, to its left, and below it. A later attempt runs only if
' the earlier ones did not snap. The code works through shared fields: it sets couleur1 or
' chiffre, calls couleur_triangle or chiffrage, and then reads couleur or
' chiffred/chiffreg/chiffreb. A rejected drop sends the tile back to triangle55_1's position, and
' an accepted one raises the placed-tile counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle55_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_4.MouseUpEvent
        ' A right click hides this tile and brings triangle55_5 to the front. The rest of the
        ' handler does not run for triangle55_4.
        If e.button = 2 Then
            triangle55_4.Visible = False
            triangle55_5.Visible = True
            triangle55_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown, but every release other than a right click runs
        ' the checks below, so each drop is evaluated from scratch.
        If e.button = 1 Then _mouseDown = False
        ' trgN marks that attempt N snapped to its anchor, and trdN and trhN mark the two extra
        ' neighbours found for that attempt. All nine are cleared so that the form is built only
        ' from what this drop found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge numbers. When the rows are built, chiffre1g is paired
        ' with a neighbour's d value, chiffre1d with a g value and chiffre1h with a b value. For
        ' example, an anchor whose d edge holds 3 produces the row 3 + 8 in addition mode.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 5
        ' Attempt 1 scans every odd-numbered name from triangle1_1 to triangle61_5 (suffixes 1, 3
        ' and 5) and looks each one up by name. Each name costs a full pass over Panel1.Controls,
        ' and names that no control carries simply match nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a=12 and b=3 give "triangle12_3". Mid from position 9 skips the
                ' eight letters of "triangle", so the colour key built below becomes "coul12_3d".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles act as anchors, and only while this tile is higher
                        ' than socle1 by at least one tile height. For example, with socle1.Top
                        ' 500 and triangle1_1.Height 53, only a Top below 447 qualifies.
                        If ctrl.Enabled = False And triangle55_4.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled tile found, before the
                            ' distance test. couleur is then read only for the tile that falls in
                            ' the snap zone.
                            Call couleur_triangle()
                            ' The snap zone is the slot just right of the anchor: Top within 10 px
                            ' of ctrl.Top, and Left within 10 px of ctrl.Left + 30. For example,
                            ' an anchor at Left 100 and Top 200 accepts a drop at Left 138 and Top
                            ' 195, because 138 - 130 = 8 and 195 - 200 = -5.
                            If (triangle55_4.Top - (ctrl.Top)) <= 10 And (triangle55_4.Top - (ctrl.Top)) >= -10 And (triangle55_4.Left - ((ctrl.Left) + 30)) <= 10 And (triangle55_4.Left - ((ctrl.Left) + 30)) >= -10 Then
                                ' On the anchor's d edge only couleur 3 and 4 are accepted. Any
                                ' other value rejects the whole drop at once, without looking at
                                ' further tiles.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre, and the anchor's d-edge
                                    ' number is then taken from chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps to the exact slot and is disabled, so later
                                    ' scans treat it as placed. Setting trg1 keeps attempts 2 and
                                    ' 3 from running.
                                    triangle55_4.Top = ctrl.Top
                                    triangle55_4.Left = (ctrl.Left) + 30
                                    triangle55_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the tile goes back to triangle55_1's position.
                                    ' trg1 is still 0 here, so no form opens and the counter is
                                    ' not raised.
                                    triangle55_4.Top = triangle55_1.Top
                                    triangle55_4.Left = triangle55_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' The second side for attempt 1 is a disabled tile exactly 30 px to the right at the same
        ' Top. No tolerance is needed, because this tile was just moved to exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g edge is the one that touches this tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle55_4.Left + 30) = ctrl2.Left And triangle55_4.Top = (ctrl2.Top) Then
                                    ' Any couleur from 1 to 4 is accepted on this side. Other
                                    ' values undo the snap, re-enable the tile and exit, so no
                                    ' form appears even though trg1 is 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The value in chiffre3g becomes the partner of chiffre1d
                                        ' in the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle55_4.Top = triangle55_1.Top
                                        triangle55_4.Left = triangle55_1.Left
                                        ' Enabled is restored because the snap above disabled the
                                        ' tile. Otherwise later scans would take it for a placed
                                        ' tile.
                                        triangle55_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2

                Next d
            Next c
        End If

        ' The third side for attempt 1 is a disabled tile exactly 53 px higher at the same Left.
        ' Its b edge must have couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If (triangle55_4.Top - 53) = ctrl3.Top And triangle55_4.Left = (ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' The value in chiffre4b becomes the partner of chiffre1h
                                        ' in the third exercise row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle55_4.Top = triangle55_1.Top
                                        triangle55_4.Left = triangle55_1.Left
                                        triangle55_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' This overlap guard rejects the drop when a disabled even-numbered tile (suffix 2, 4 or
        ' 6) sits exactly on this tile's coordinates. triangle55_4 is itself even-numbered and is
        ' disabled after a snap, so it is excluded by name. The guard also runs when trg1 is 0,
        ' and then compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_4") Then
                                ' The position goes back to triangle55_1's, and Enabled is
                                ' restored so the tile no longer counts as placed.
                                triangle55_4.Enabled = True
                                triangle55_4.Top = triangle55_1.Top
                                triangle55_4.Left = triangle55_1.Left
                                triangle55_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' The exercise form is built only for an accepted attempt 1. It is shown first, and its
        ' labels are filled afterwards.
        If trg1 = 1 Then
            Dim fnt As New calculseul

            fnt.Show()

            ' operation selects the exercise type: 1 is addition, 2 subtraction, 3 multiplication
            ' and 4 division, shown with ":". Row 1 pairs the anchor's d number chiffre2d with
            ' chiffre1g.
            If operation = 1 Then
                fnt.chiffre1.Text = chiffre2d
                fnt.chiffre2.Text = chiffre1g
                fnt.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number comes first, so the expected result is never
                ' negative. For example, chiffre2d 3 against chiffre1g 8 shows 8 - 3. Equal values
                ' take the Else branch and show the same numbers.
                If chiffre2d > chiffre1g Then
                    fnt.chiffre1.Text = chiffre2d

                    fnt.chiffre2.Text = chiffre1g
                Else
                    fnt.chiffre1.Text = chiffre1g
                    fnt.chiffre2.Text = chiffre2d
                End If
                fnt.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd lies in [0, 1), Int(2 *
                ' Rnd() + 1) is 1 or 2, and it decides which factor appears first. For example,
                ' Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fnt.chiffre1.Text = chiffre2d
                    fnt.chiffre2.Text = chiffre1g
                Else
                    fnt.chiffre1.Text = chiffre1g
                    fnt.chiffre2.Text = chiffre2d


                End If
                fnt.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. With chiffre1g 8 and chiffre2d 2 the
                ' row reads 8 : 2.
                If chiffre2d > chiffre1g Then
                    fnt.chiffre1.Text = chiffre2d
                    fnt.chiffre2.Text = chiffre1g
                Else
                    fnt.chiffre1.Text = chiffre1g
                    fnt.chiffre2.Text = chiffre2d
                End If
                fnt.signe1.Text = ":"
            End If
            ' Row 2 exists only if the right neighbour was found. It pairs that neighbour's g
            ' number chiffre3g with chiffre1d, using the same four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fnt.chiffre3.Text = chiffre3g
                    fnt.chiffre4.Text = chiffre1d
                    fnt.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' This is the same larger-first ordering as row 1. For example, chiffre3g 4
                    ' against chiffre1d 1 shows 4 - 1.
                    If chiffre3g > chiffre1d Then
                        fnt.chiffre3.Text = chiffre3g
                        fnt.chiffre4.Text = chiffre1d
                    Else
                        fnt.chiffre3.Text = chiffre1d
                        fnt.chiffre4.Text = chiffre3g
                    End If
                    fnt.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own order, so the rows of one form can
                    ' differ in which factor comes first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fnt.chiffre3.Text = chiffre3g
                        fnt.chiffre4.Text = chiffre1d
                    Else
                        fnt.chiffre3.Text = chiffre1d
                        fnt.chiffre4.Text = chiffre3g
                    End If
                    fnt.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fnt.chiffre3.Text = chiffre3g
                        fnt.chiffre4.Text = chiffre1d
                    Else
                        fnt.chiffre3.Text = chiffre1d
                        fnt.chiffre4.Text = chiffre3g
                    End If
                    fnt.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fnt.chiffre5.Text = chiffre4b
                    fnt.chiffre6.Text = chiffre1h
                    fnt.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre4b 2 and chiffre1h 5 this shows 5 - 2, because the Else branch
                    ' puts chiffre1h first.
                    If chiffre4b > chiffre1h Then
                        fnt.chiffre5.Text = chiffre4b
                        fnt.chiffre6.Text = chiffre1h
                    Else
                        fnt.chiffre5.Text = chiffre1h
                        fnt.chiffre6.Text = chiffre4b
                    End If
                    fnt.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fnt.chiffre5.Text = chiffre4b
                        fnt.chiffre6.Text = chiffre1h
                    Else
                        fnt.chiffre5.Text = chiffre1h
                        fnt.chiffre6.Text = chiffre4b
                    End If
                    fnt.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fnt.chiffre5.Text = chiffre4b
                        fnt.chiffre6.Text = chiffre1h
                    Else
                        fnt.chiffre5.Text = chiffre1h
                        fnt.chiffre6.Text = chiffre4b
                    End If
                    fnt.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour gets "/" in both operands and in its result, and its
            ' result box is disabled.
            If trd1 = 0 Then
                fnt.chiffre3.Text = "/"
                fnt.chiffre4.Text = "/"
                fnt.resultat2.Text = "/"
                fnt.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fnt.chiffre5.Text = "/"
                fnt.chiffre6.Text = "/"
                fnt.resultat3.Text = "/"
                fnt.resultat3.Enabled = False

            End If
            ' When only the anchor row exists, the total box is also filled with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                fnt.total.Text = "/"
                fnt.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the two m labels of each existing row show nombrechiffre
            ' followed by " x". m3 to m6 are set only for rows that have a neighbour.
            If chiffremultiple = 1 Then
                fnt.m1.Text = nombrechiffre & " x"
                fnt.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fnt.m3.Text = nombrechiffre & " x"
                    fnt.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fnt.m5.Text = nombrechiffre & " x"
                    fnt.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If
        ' Attempt 2 runs only if attempt 1 did not snap. It targets the slot left of a disabled
        ' tile: Left within 10 px of ctrl.Left - 30, and Top within 10 px of ctrl.Top.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' This time the anchor's g edge is read, so the key ends in "g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle55_4.Top - (ctrl.Top)) <= 10 And (triangle55_4.Top - (ctrl.Top)) >= -10 And (triangle55_4.Left - ((ctrl.Left) - 30)) <= 10 And (triangle55_4.Left - ((ctrl.Left) - 30)) >= -10 Then
                                    ' Any couleur from 1 to 4 is accepted on the anchor's g edge,
                                    ' and the number goes to chiffre2g.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_4.Top = ctrl.Top
                                        triangle55_4.Left = (ctrl.Left) - 30
                                        triangle55_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt. It is never cleared
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle55_4.Top = triangle55_1.Top
                                        triangle55_4.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The second side for attempt 2 is a disabled tile exactly 30 px to the left at the
            ' same Top. Its d edge needs couleur 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle55_4.Left - 30) = ctrl2.Left And triangle55_4.Top = (ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_4.Top = triangle55_1.Top
                                            triangle55_4.Left = triangle55_1.Left
                                            ' Enabled is restored because the snap in this attempt
                                            ' disabled the tile.
                                            triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c
            End If

            ' The third side for attempt 2 uses the same upper-neighbour test as attempt 1: 53 px
            ' higher, b edge with couleur 2 or 4. It writes chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If (triangle55_4.Top - 53) = ctrl3.Top And triangle55_4.Left = (ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle55_4.Top = triangle55_1.Top
                                            triangle55_4.Left = triangle55_1.Left
                                            triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' This is the same overlap guard, now checked against the position chosen by attempt
            ' 2.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_4") Then
                                    triangle55_4.Enabled = True
                                    triangle55_4.Top = triangle55_1.Top
                                    triangle55_4.Left = triangle55_1.Left
                                    triangle55_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The rows for attempt 2 pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. Each row follows the same operation rules as in attempt 1.
            If trg2 = 1 Then
                Dim fnt As New calculseul

                fnt.Show()

                If operation = 1 Then
                    fnt.chiffre1.Text = chiffre2g
                    fnt.chiffre2.Text = chiffre1d
                    fnt.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, in subtraction mode chiffre2g 6 against chiffre1d 1 shows 6 -
                    ' 1.
                    If chiffre2g > chiffre1d Then
                        fnt.chiffre1.Text = chiffre2g

                        fnt.chiffre2.Text = chiffre1d
                    Else
                        fnt.chiffre1.Text = chiffre1d
                        fnt.chiffre2.Text = chiffre2g
                    End If
                    fnt.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fnt.chiffre1.Text = chiffre2g
                        fnt.chiffre2.Text = chiffre1d
                    Else
                        fnt.chiffre1.Text = chiffre1d
                        fnt.chiffre2.Text = chiffre2g


                    End If
                    fnt.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fnt.chiffre1.Text = chiffre2g
                        fnt.chiffre2.Text = chiffre1d
                    Else
                        fnt.chiffre1.Text = chiffre1d
                        fnt.chiffre2.Text = chiffre2g
                    End If
                    fnt.signe1.Text = ":"
                End If

                ' Row 2 here uses the left neighbour's d number against this tile's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fnt.chiffre3.Text = chiffre3d
                        fnt.chiffre4.Text = chiffre1g
                        fnt.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fnt.chiffre3.Text = chiffre3d
                            fnt.chiffre4.Text = chiffre1g
                        Else
                            fnt.chiffre3.Text = chiffre1g
                            fnt.chiffre4.Text = chiffre3d
                        End If
                        fnt.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fnt.chiffre3.Text = chiffre3d
                            fnt.chiffre4.Text = chiffre1g
                        Else
                            fnt.chiffre3.Text = chiffre1g
                            fnt.chiffre4.Text = chiffre3d
                        End If
                        fnt.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fnt.chiffre3.Text = chiffre3d
                            fnt.chiffre4.Text = chiffre1g
                        Else
                            fnt.chiffre3.Text = chiffre1g
                            fnt.chiffre4.Text = chiffre3d
                        End If
                        fnt.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is identical to attempt 1's, because the upper-neighbour test is the same.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fnt.chiffre5.Text = chiffre4b
                        fnt.chiffre6.Text = chiffre1h
                        fnt.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fnt.chiffre5.Text = chiffre4b
                            fnt.chiffre6.Text = chiffre1h
                        Else
                            fnt.chiffre5.Text = chiffre1h
                            fnt.chiffre6.Text = chiffre4b
                        End If
                        fnt.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fnt.chiffre5.Text = chiffre4b
                            fnt.chiffre6.Text = chiffre1h
                        Else
                            fnt.chiffre5.Text = chiffre1h
                            fnt.chiffre6.Text = chiffre4b
                        End If
                        fnt.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fnt.chiffre5.Text = chiffre4b
                            fnt.chiffre6.Text = chiffre1h
                        Else
                            fnt.chiffre5.Text = chiffre1h
                            fnt.chiffre6.Text = chiffre4b
                        End If
                        fnt.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" and their result boxes are disabled, just as in attempt 1.
                If trd2 = 0 Then
                    fnt.chiffre3.Text = "/"
                    fnt.chiffre4.Text = "/"
                    fnt.resultat2.Text = "/"
                    fnt.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fnt.chiffre5.Text = "/"
                    fnt.chiffre6.Text = "/"
                    fnt.resultat3.Text = "/"
                    fnt.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fnt.total.Text = "/"
                    fnt.total.Enabled = False
                End If
                ' The m labels are filled under the same rule as in attempt 1, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    fnt.m1.Text = nombrechiffre & " x"
                    fnt.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fnt.m3.Text = nombrechiffre & " x"
                        fnt.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fnt.m5.Text = nombrechiffre & " x"
                        fnt.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' Attempt 3 runs only if neither earlier attempt snapped. It targets the slot below a
        ' disabled tile: Top within 10 px of ctrl.Top + 53, and Left within 10 px of ctrl.Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor's b edge is read here, with the same key form as
                                ' before and the suffix "b".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' For example, an anchor at Top 200 and Left 100 accepts a drop at
                                ' Top 250 and Left 104, because 250 - 200 - 53 = -3 and 104 - 100
                                ' = 4.
                                If (triangle55_4.Top - (ctrl.Top) - 53) <= 10 And (triangle55_4.Top - (ctrl.Top) - 53) >= -10 And (triangle55_4.Left - ((ctrl.Left))) <= 10 And (triangle55_4.Left - ((ctrl.Left))) >= -10 Then
                                    ' Only couleur 2 or 4 is accepted on the anchor's b edge, and
                                    ' the number goes to chiffre2b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile snaps 53 px below the anchor, the same vertical
                                        ' step that the upper-neighbour tests use.
                                        triangle55_4.Top = (ctrl.Top) + 53
                                        triangle55_4.Left = (ctrl.Left)
                                        triangle55_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_4.Top = triangle55_1.Top
                                        triangle55_4.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The left neighbour for attempt 3 is a disabled tile exactly 30 px to the left. Its d
            ' edge needs couleur 3 or 4, and the number goes to chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle55_4.Left - 30) = ctrl2.Left And triangle55_4.Top = (ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_4.Top = triangle55_1.Top
                                            triangle55_4.Left = triangle55_1.Left
                                            triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c
            End If

            ' The right neighbour for attempt 3 is a disabled tile exactly 30 px to the right. Its
            ' g edge may have any couleur from 1 to 4, and the number goes to chiffre4g and trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle55_4.Left + 30) = ctrl3.Left And triangle55_4.Top = (ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle55_4.Top = triangle55_1.Top
                                            triangle55_4.Left = triangle55_1.Left
                                            triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' This is the same overlap guard, now checked against the position chosen by attempt
            ' 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_4.Top = ctrl4.Top And triangle55_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_4") Then
                                    triangle55_4.Enabled = True
                                    triangle55_4.Top = triangle55_1.Top
                                    triangle55_4.Left = triangle55_1.Left
                                    triangle55_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The rows for attempt 3 pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim fnt As New calculseul

                fnt.Show()

                If operation = 1 Then
                    fnt.chiffre1.Text = chiffre2b
                    fnt.chiffre2.Text = chiffre1h
                    fnt.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b 7 against chiffre1h 5 in subtraction mode shows 7 -
                    ' 5.
                    If chiffre2b > chiffre1h Then
                        fnt.chiffre1.Text = chiffre2b
                        fnt.chiffre2.Text = chiffre1h
                    Else
                        fnt.chiffre1.Text = chiffre1h
                        fnt.chiffre2.Text = chiffre2b
                    End If
                    fnt.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fnt.chiffre1.Text = chiffre2b
                        fnt.chiffre2.Text = chiffre1h
                    Else
                        fnt.chiffre1.Text = chiffre1h
                        fnt.chiffre2.Text = chiffre2b
                    End If
                    fnt.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fnt.chiffre1.Text = chiffre2b
                        fnt.chiffre2.Text = chiffre1h
                    Else
                        fnt.chiffre1.Text = chiffre1h
                        fnt.chiffre2.Text = chiffre2b
                    End If
                    fnt.signe1.Text = ":"
                End If
                ' Row 2 uses the left neighbour's d number against this tile's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fnt.chiffre3.Text = chiffre3d
                        fnt.chiffre4.Text = chiffre1g
                        fnt.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fnt.chiffre3.Text = chiffre3d
                            fnt.chiffre4.Text = chiffre1g
                        Else
                            fnt.chiffre3.Text = chiffre1g
                            fnt.chiffre4.Text = chiffre3d
                        End If
                        fnt.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fnt.chiffre3.Text = chiffre3d
                            fnt.chiffre4.Text = chiffre1g
                        Else
                            fnt.chiffre3.Text = chiffre1g
                            fnt.chiffre4.Text = chiffre3d
                        End If
                        fnt.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fnt.chiffre3.Text = chiffre3d
                            fnt.chiffre4.Text = chiffre1g
                        Else
                            fnt.chiffre3.Text = chiffre1g
                            fnt.chiffre4.Text = chiffre3d
                        End If
                        fnt.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the right neighbour's g number against this tile's d number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fnt.chiffre5.Text = chiffre4g
                        fnt.chiffre6.Text = chiffre1d
                        fnt.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fnt.chiffre5.Text = chiffre4g
                            fnt.chiffre6.Text = chiffre1d
                        Else
                            fnt.chiffre5.Text = chiffre1d
                            fnt.chiffre6.Text = chiffre4g
                        End If
                        fnt.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fnt.chiffre5.Text = chiffre4g
                            fnt.chiffre6.Text = chiffre1d
                        Else
                            fnt.chiffre5.Text = chiffre1d
                            fnt.chiffre6.Text = chiffre4g
                        End If
                        fnt.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fnt.chiffre5.Text = chiffre4g
                            fnt.chiffre6.Text = chiffre1d
                        Else
                            fnt.chiffre5.Text = chiffre1d
                            fnt.chiffre6.Text = chiffre4g
                        End If
                        fnt.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are marked with "/" and disabled, in the same way as the other
                ' attempts.
                If trd3 = 0 Then
                    fnt.chiffre3.Text = "/"
                    fnt.chiffre4.Text = "/"
                    fnt.resultat2.Text = "/"
                    fnt.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fnt.chiffre5.Text = "/"
                    fnt.chiffre6.Text = "/"
                    fnt.resultat3.Text = "/"
                    fnt.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fnt.total.Text = "/"
                    fnt.total.Enabled = False
                End If
                ' The m labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    fnt.m1.Text = nombrechiffre & " x"
                    fnt.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fnt.m3.Text = nombrechiffre & " x"
                        fnt.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fnt.m5.Text = nombrechiffre & " x"
                        fnt.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' When no attempt snapped, the tile goes back to triangle55_1's position. This includes
        ' drops at or below the height limit set by socle1.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle55_4.Top = triangle55_1.Top
            triangle55_4.Left = triangle55_1.Left
        End If
        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. A rejection
        ' inside any attempt exits before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
