Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle24_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_5.MouseUpEvent

        ' A right click hides this tile and brings triangle24_6 to the front in its place. The rest
        ' of the handler does not run against triangle24_5.
        If e.button = 2 Then
            triangle24_5.Visible = False
            triangle24_6.Visible = True
            triangle24_6.BringToFront()
            Exit Sub
        End If


        ' Only button 1 clears _mouseDown. Any button other than 2 still falls through to the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on each release, so a result from an earlier drop cannot
        ' carry into this one. The trg flags pick the attachment mode that fired, and the trd/trh
        ' flags mark extra neighbours found after the snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own three edge numbers. In every calculator built below, chiffre1g
        ' is paired with the neighbour 30 px to the left, chiffre1d with the one 30 px to the
        ' right, and chiffre1b with the one 53 px below.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 4

        'si nouveau jeu ************************************************************
        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are scanned as anchors, so triangle24_5 can never
            ' be picked as its own anchor.
            For b = 2 To 6 Step 2
                ' Each of the 183 names (61 × 3) is matched by scanning all of Panel1.Controls, so
                ' the cost grows with both the grid range and the control count.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile is disabled here when it snaps, so Enabled = False marks a tile
                        ' already fixed on the board. Only such tiles whose top is more than one
                        ' triangle1_1 height above socle1 can act as the anchor; the later
                        ' neighbour checks do not apply this height test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d".
                            ' couleur1 is set just before couleur_triangle runs, and couleur is
                            ' read after it, even for candidates that turn out to be far from the
                            ' tile.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap window is ±10 px around the spot 30 px right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 and a tile
                            ' dropped at Left 135, Top 195 give 135 − 130 = 5 and 195 − 200 = −5,
                            ' both inside, so the tile snaps to Left 130, Top 200.
                            If triangle24_5.Top - ctrl.Top <= 10 And triangle24_5.Top - ctrl.Top >= -10 And triangle24_5.Left - (ctrl.Left + 30) <= 10 And triangle24_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 pass on this side. Code 4 passes every edge test
                                ' in this handler, while 1, 2 and 3 each pass only one kind of
                                ' edge.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is built from the same name pattern before chiffrage
                                    ' runs, and chiffred is read right after it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' This value feeds the first calculator line, where it is
                                    ' paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The tile is moved to exact grid coordinates, which the
                                    ' neighbour and overlap checks below compare with strict
                                    ' equality.
                                    triangle24_5.Top = ctrl.Top
                                    triangle24_5.Left = ctrl.Left + 30
                                    ' The scans in this handler treat disabled tiles as placed, so
                                    ' this marks the tile as fixed.
                                    triangle24_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A candidate in range but with the wrong colour returns the
                                    ' tile to triangle24_2's position and ends the handler, with
                                    ' no calculator and no count.
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next b
        Next a

        ' This runs only after a snap, so the tests can use exact equality instead of the ±10
        ' window.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" colour of each placed tile is read here, to test the
                                ' tile sitting exactly 30 px to the right of triangle24_5.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly at Left + 30 on the same Top. A
                                ' tile a pixel off is not treated as a neighbour.
                                If triangle24_5.Left + 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g goes into the second calculator line. If no
                                        ' neighbour is found, trd1 stays 0 and that line is greyed
                                        ' out later.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the snap is undone: the position is reset
                                        ' and Enabled is set back to True so the tile can be moved
                                        ' again.
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        triangle24_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If


        ' This looks for a placed tile exactly 53 px below and reads its "h" colour; only codes 2
        ' and 4 pass.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' 53 is the vertical step between a tile and the one beneath it,
                                ' just as 30 is the horizontal step in the side checks.
                                If triangle24_5.Top + 53 = ctrl3.Top And triangle24_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third calculator line, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side check, a wrong colour below undoes the
                                        ' snap even if the side neighbours matched.
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        triangle24_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If


        ' This overlap guard scans names ending in _1, _3 or _5. If any placed tile other than
        ' triangle24_5 has exactly the same Top and Left, the drop is undone. It also runs when
        ' nothing snapped; in that case it compares the raw drop position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle24_5 is in this scan; once
                            ' the snap has disabled it, it would always match its own position.
                            If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then
                                triangle24_5.Enabled = True
                                triangle24_5.Top = triangle24_2.Top
                                triangle24_5.Left = triangle24_2.Left
                                triangle24_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        'calcul et affichage

        If trg1 = 1 Then
            ' A new calculseul form is opened for each accepted drop. Its chiffre1..6, signe1..3,
            ' resultat2/3, total and m1..m6 controls are filled directly from here after Show.
            Dim calculsimple As New calculseul
            calculsimple.Show()
            ' Timer2 and valide are set on every accepted drop, in all three modes.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":"; any other value
            ' leaves the line's numbers and sign unset. For 2 and 4 the larger number goes first.
            ' Example: with chiffre1g = 9 and a neighbour value of 5, operation 2 finds 5 > 9
            ' false and shows 9 - 5.
            If operation = 1 Then
                calculsimple.chiffre1.Text = chiffre2d
                calculsimple.chiffre2.Text = chiffre1g
                calculsimple.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' On a tie the Else branch runs and chiffre1g is placed first; both operands are
                ' equal, so the result is the same.
                If chiffre2d > chiffre1g Then
                    calculsimple.chiffre1.Text = chiffre2d
                    calculsimple.chiffre2.Text = chiffre1g
                Else
                    calculsimple.chiffre1.Text = chiffre1g
                    calculsimple.chiffre2.Text = chiffre2d
                End If
                calculsimple.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. Example: Rnd = 0.7 gives 2.4, then 2, which puts chiffre1g first. Only
                ' multiplication gets a random order; the product is the same either way.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculsimple.chiffre1.Text = chiffre2d
                    calculsimple.chiffre2.Text = chiffre1g
                Else
                    calculsimple.chiffre1.Text = chiffre1g
                    calculsimple.chiffre2.Text = chiffre2d
                End If
                calculsimple.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculsimple.chiffre1.Text = chiffre2d
                    calculsimple.chiffre2.Text = chiffre1g
                Else
                    calculsimple.chiffre1.Text = chiffre1g
                    calculsimple.chiffre2.Text = chiffre2d
                End If
                calculsimple.signe1.Text = ":"
            End If

            ' The second line pairs the right neighbour's chiffre3g with chiffre1d, using the same
            ' ordering per operation as the first line.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculsimple.chiffre3.Text = chiffre3g
                    calculsimple.chiffre4.Text = chiffre1d
                    calculsimple.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first rule keeps subtraction and division from putting the
                    ' smaller operand first.
                    If chiffre3g > chiffre1d Then
                        calculsimple.chiffre3.Text = chiffre3g
                        calculsimple.chiffre4.Text = chiffre1d
                    Else
                        calculsimple.chiffre3.Text = chiffre1d
                        calculsimple.chiffre4.Text = chiffre3g
                    End If
                    calculsimple.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculsimple.chiffre3.Text = chiffre3g
                        calculsimple.chiffre4.Text = chiffre1d
                    Else
                        calculsimple.chiffre3.Text = chiffre1d
                        calculsimple.chiffre4.Text = chiffre3g
                    End If
                    calculsimple.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculsimple.chiffre3.Text = chiffre3g
                        calculsimple.chiffre4.Text = chiffre1d
                    Else
                        calculsimple.chiffre3.Text = chiffre1d
                        calculsimple.chiffre4.Text = chiffre3g
                    End If
                    calculsimple.signe2.Text = ":"
                End If
            End If
            ' The third line pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculsimple.chiffre5.Text = chiffre4h
                    calculsimple.chiffre6.Text = chiffre1b
                    calculsimple.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculsimple.chiffre5.Text = chiffre4h
                        calculsimple.chiffre6.Text = chiffre1b
                    Else
                        calculsimple.chiffre5.Text = chiffre1b
                        calculsimple.chiffre6.Text = chiffre4h
                    End If
                    calculsimple.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculsimple.chiffre5.Text = chiffre4h
                        calculsimple.chiffre6.Text = chiffre1b
                    Else
                        calculsimple.chiffre5.Text = chiffre1b
                        calculsimple.chiffre6.Text = chiffre4h
                    End If
                    calculsimple.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculsimple.chiffre5.Text = chiffre4h
                        calculsimple.chiffre6.Text = chiffre1b
                    Else
                        calculsimple.chiffre5.Text = chiffre1b
                        calculsimple.chiffre6.Text = chiffre4h
                    End If
                    calculsimple.signe3.Text = ":"
                End If

            End If

            ' A line with no matching neighbour is filled with "/" and its answer box is disabled.
            ' The first line is never treated this way, because this block runs only when trg1 =
            ' 1.
            If trd1 = 0 Then
                calculsimple.chiffre3.Text = "/"
                calculsimple.chiffre4.Text = "/"
                calculsimple.resultat2.Text = "/"
                calculsimple.resultat2.Enabled = False
            End If
            ' The same greying is applied to the third line when no tile sits below.
            If trh1 = 0 Then
                calculsimple.chiffre5.Text = "/"
                calculsimple.chiffre6.Text = "/"
                calculsimple.resultat3.Text = "/"
                calculsimple.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra lines are missing, so a single exercise has
            ' no total to fill.
            If trd1 = 0 And trh1 = 0 Then
                calculsimple.total.Text = "/"
                calculsimple.total.Enabled = False
            End If
            ' When chiffremultiple = 1, each shown operand gets a nombrechiffre & " x" label.
            ' m3..m6 are left untouched for missing lines, matching their "/" operands.
            If chiffremultiple = 1 Then
                calculsimple.m1.Text = nombrechiffre & " x"
                calculsimple.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculsimple.m3.Text = nombrechiffre & " x"
                    calculsimple.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculsimple.m5.Text = nombrechiffre & " x"
                    calculsimple.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '****************************************************
        'si pas de nouveau jeu********************************

        If trg1 = 0 Then

            ' The second mode is tried only if the first did not snap. The tile goes 30 px to the
            ' left of a placed tile, using that tile's "g" colour and accepting codes 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The suffix is "g" here because the anchor lies to the tile's
                                ' right, the mirror of the first mode's "d".
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is centred on ctrl.Left − 30. Example: a candidate at
                                ' Left 200, Top 100 and a tile at Left 165, Top 108 give 165 − 170
                                ' = −5 and 8, both inside ±10, so the tile snaps to Left 170, Top
                                ' 100.
                                If triangle24_5.Top - ctrl.Top <= 10 And triangle24_5.Top - ctrl.Top >= -10 And triangle24_5.Left - (ctrl.Left - 30) <= 10 And triangle24_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand and is paired with
                                        ' chiffre1d, the tile's edge facing the anchor on its
                                        ' right.
                                        chiffre2g = chiffreg
                                        triangle24_5.Top = ctrl.Top
                                        triangle24_5.Left = ctrl.Left - 30
                                        triangle24_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        ' A wrong-coloured anchor in range rejects the drop just
                                        ' as in the first mode.
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' After a left snap, the other side is checked: a placed tile exactly 30 px to the
            ' left, with its "d" colour needing code 3 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Strict equality on Left − 30 and Top, which holds only
                                    ' because the tile was just moved to grid coordinates.
                                    If triangle24_5.Left - 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d goes into the second line, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch on this side undoes the snap and
                                            ' re-enables the tile.
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If


            ' The check below is the same as in the first mode and writes the shared chiffre4h
            ' field; here it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    ' A tile is taken as below when its Top is exactly 53 px lower
                                    ' and its Left is equal.
                                    If triangle24_5.Top + 53 = ctrl3.Top And triangle24_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If


            ' The same overlap guard, applied to the position reached in this mode or to the raw
            ' drop position if nothing snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test again stops the now-disabled tile from matching
                                ' itself.
                                If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then
                                    triangle24_5.Enabled = True
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    triangle24_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            'calcul
            If trg2 = 1 Then
                ' The pairs mirror the first mode: the right anchor's chiffre2g with chiffre1d,
                ' the left neighbour's chiffre3d with chiffre1g, and the lower neighbour's
                ' chiffre4h with chiffre1b.
                Dim calculsimple2 As New calculseul
                calculsimple2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Signs and larger-first ordering follow the same operation codes as the first
                ' calculator.
                If operation = 1 Then
                    calculsimple2.chiffre1.Text = chiffre2g
                    calculsimple2.chiffre2.Text = chiffre1d
                    calculsimple2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre2g = 8 and chiffre1d = 6, operation 2 gives 8 - 6 and
                    ' operation 4 gives 8 : 6.
                    If chiffre2g > chiffre1d Then
                        calculsimple2.chiffre1.Text = chiffre2g
                        calculsimple2.chiffre2.Text = chiffre1d
                    Else
                        calculsimple2.chiffre1.Text = chiffre1d
                        calculsimple2.chiffre2.Text = chiffre2g
                    End If
                    calculsimple2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculsimple2.chiffre1.Text = chiffre2g
                        calculsimple2.chiffre2.Text = chiffre1d
                    Else
                        calculsimple2.chiffre1.Text = chiffre1d
                        calculsimple2.chiffre2.Text = chiffre2g
                    End If
                    calculsimple2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculsimple2.chiffre1.Text = chiffre2g
                        calculsimple2.chiffre2.Text = chiffre1d
                    Else
                        calculsimple2.chiffre1.Text = chiffre1d
                        calculsimple2.chiffre2.Text = chiffre2g
                    End If
                    calculsimple2.signe1.Text = ":"
                End If

                ' The second line is filled only when the left neighbour matched; otherwise the
                ' "/" block below takes over.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculsimple2.chiffre3.Text = chiffre3d
                        calculsimple2.chiffre4.Text = chiffre1g
                        calculsimple2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsimple2.chiffre3.Text = chiffre3d
                            calculsimple2.chiffre4.Text = chiffre1g
                        Else
                            calculsimple2.chiffre3.Text = chiffre1g
                            calculsimple2.chiffre4.Text = chiffre3d
                        End If
                        calculsimple2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculsimple2.chiffre3.Text = chiffre3d
                            calculsimple2.chiffre4.Text = chiffre1g
                        Else
                            calculsimple2.chiffre3.Text = chiffre1g
                            calculsimple2.chiffre4.Text = chiffre3d
                        End If
                        calculsimple2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsimple2.chiffre3.Text = chiffre3d
                            calculsimple2.chiffre4.Text = chiffre1g
                        Else
                            calculsimple2.chiffre3.Text = chiffre1g
                            calculsimple2.chiffre4.Text = chiffre3d
                        End If
                        calculsimple2.signe2.Text = ":"
                    End If
                End If

                ' The third line depends on trh2 and uses the same chiffre4h and chiffre1b pairing
                ' as the other modes.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculsimple2.chiffre5.Text = chiffre4h
                        calculsimple2.chiffre6.Text = chiffre1b
                        calculsimple2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculsimple2.chiffre5.Text = chiffre4h
                            calculsimple2.chiffre6.Text = chiffre1b
                        Else
                            calculsimple2.chiffre5.Text = chiffre1b
                            calculsimple2.chiffre6.Text = chiffre4h
                        End If
                        calculsimple2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculsimple2.chiffre5.Text = chiffre4h
                            calculsimple2.chiffre6.Text = chiffre1b
                        Else
                            calculsimple2.chiffre5.Text = chiffre1b
                            calculsimple2.chiffre6.Text = chiffre4h
                        End If
                        calculsimple2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculsimple2.chiffre5.Text = chiffre4h
                            calculsimple2.chiffre6.Text = chiffre1b
                        Else
                            calculsimple2.chiffre5.Text = chiffre1b
                            calculsimple2.chiffre6.Text = chiffre4h
                        End If
                        calculsimple2.signe3.Text = ":"
                    End If
                End If

                ' Missing lines are greyed out as in the first mode, here driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculsimple2.chiffre3.Text = "/"
                    calculsimple2.chiffre4.Text = "/"
                    calculsimple2.resultat2.Text = "/"
                    calculsimple2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculsimple2.chiffre5.Text = "/"
                    calculsimple2.chiffre6.Text = "/"
                    calculsimple2.resultat3.Text = "/"
                    calculsimple2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculsimple2.total.Text = "/"
                    calculsimple2.total.Enabled = False
                End If
                ' The operand labels are applied only to lines that are present.
                If chiffremultiple = 1 Then
                    calculsimple2.m1.Text = nombrechiffre & " x"
                    calculsimple2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculsimple2.m3.Text = nombrechiffre & " x"
                        calculsimple2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculsimple2.m5.Text = nombrechiffre & " x"
                        calculsimple2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third mode is tried only if neither horizontal mode snapped. The tile is placed
        ' directly above a placed tile, reading that tile's "h" colour and accepting codes 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is below the tile, so its "h" colour is the one read
                                ' here.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' The distance is measured against ctrl.Top − 53. Example: a
                                ' candidate at Top 300, Left 100 and a tile at Top 250, Left 104
                                ' give 250 − 300 + 53 = 3 and 104 − 100 = 4, both inside ±10, so
                                ' the tile snaps to Top 247, Left 100.
                                If triangle24_5.Top - ctrl.Top + 53 <= 10 And triangle24_5.Top - ctrl.Top + 53 >= -10 And triangle24_5.Left - ctrl.Left <= 10 And triangle24_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h becomes the first operand and is paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle24_5.Top = ctrl.Top - 53
                                        triangle24_5.Left = ctrl.Left
                                        triangle24_5.Enabled = False
                                        ' trg3 alone selects this mode's calculator and still
                                        ' counts the drop below.
                                        trg3 = 1
                                    Else
                                        ' A wrong-coloured tile below rejects the drop with no
                                        ' calculator.
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' After snapping above, a placed tile exactly 30 px to the left is checked through its
            ' "d" colour; a match stores chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The left neighbour must share the exact Top and sit at Left
                                    ' − 30.
                                    If triangle24_5.Left - 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If


            ' A placed tile exactly 30 px to the right is also checked, through its "g" colour
            ' with codes 1 or 4. A match stores chiffre3g and sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly at Left + 30 on the same Top.
                                    If triangle24_5.Left + 30 = ctrl3.Left And triangle24_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If


            ' The overlap guard runs once more for this mode before anything is shown.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then
                                    triangle24_5.Enabled = True
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    triangle24_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h


            ' For this mode the first line pairs the lower anchor's chiffre2h with chiffre1b. The
            ' second line, when trd3 is set, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                'calcul
                Dim calculsimple3 As New calculseul
                calculsimple3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' The operation codes and ordering rules are the same as in the other two
                ' calculators.
                If operation = 1 Then
                    calculsimple3.chiffre1.Text = chiffre2h
                    calculsimple3.chiffre2.Text = chiffre1b
                    calculsimple3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre2h = 3 and chiffre1b = 4, operation 2 finds 3 > 4 false
                    ' and shows 4 - 3.
                    If chiffre2h > chiffre1b Then
                        calculsimple3.chiffre1.Text = chiffre2h
                        calculsimple3.chiffre2.Text = chiffre1b
                    Else
                        calculsimple3.chiffre1.Text = chiffre1b
                        calculsimple3.chiffre2.Text = chiffre2h
                    End If
                    calculsimple3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculsimple3.chiffre1.Text = chiffre2h
                        calculsimple3.chiffre2.Text = chiffre1b
                    Else
                        calculsimple3.chiffre1.Text = chiffre1b
                        calculsimple3.chiffre2.Text = chiffre2h
                    End If
                    calculsimple3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculsimple3.chiffre1.Text = chiffre2h
                        calculsimple3.chiffre2.Text = chiffre1b
                    Else
                        calculsimple3.chiffre1.Text = chiffre1b
                        calculsimple3.chiffre2.Text = chiffre2h
                    End If
                    calculsimple3.signe1.Text = ":"
                End If

                ' The second line uses the left neighbour's chiffre3d with the tile's chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculsimple3.chiffre3.Text = chiffre3d
                        calculsimple3.chiffre4.Text = chiffre1g
                        calculsimple3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsimple3.chiffre3.Text = chiffre3d
                            calculsimple3.chiffre4.Text = chiffre1g
                        Else
                            calculsimple3.chiffre3.Text = chiffre1g
                            calculsimple3.chiffre4.Text = chiffre3d
                        End If
                        calculsimple3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculsimple3.chiffre3.Text = chiffre3d
                            calculsimple3.chiffre4.Text = chiffre1g
                        Else
                            calculsimple3.chiffre3.Text = chiffre1g
                            calculsimple3.chiffre4.Text = chiffre3d
                        End If
                        calculsimple3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsimple3.chiffre3.Text = chiffre3d
                            calculsimple3.chiffre4.Text = chiffre1g
                        Else
                            calculsimple3.chiffre3.Text = chiffre1g
                            calculsimple3.chiffre4.Text = chiffre3d
                        End If
                        calculsimple3.signe2.Text = ":"
                    End If
                End If

                ' The third line depends on trh3 and pairs chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculsimple3.chiffre5.Text = chiffre4h
                        calculsimple3.chiffre6.Text = chiffre1b
                        calculsimple3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculsimple3.chiffre5.Text = chiffre4h
                            calculsimple3.chiffre6.Text = chiffre1b
                        Else
                            calculsimple3.chiffre5.Text = chiffre1b
                            calculsimple3.chiffre6.Text = chiffre4h
                        End If
                        calculsimple3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculsimple3.chiffre5.Text = chiffre4h
                            calculsimple3.chiffre6.Text = chiffre1b
                        Else
                            calculsimple3.chiffre5.Text = chiffre1b
                            calculsimple3.chiffre6.Text = chiffre4h
                        End If
                        calculsimple3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculsimple3.chiffre5.Text = chiffre4h
                            calculsimple3.chiffre6.Text = chiffre1b
                        Else
                            calculsimple3.chiffre5.Text = chiffre1b
                            calculsimple3.chiffre6.Text = chiffre4h
                        End If
                        calculsimple3.signe3.Text = ":"
                    End If
                End If
                ' Absent lines are greyed out with "/" as in the other modes.
                If trd3 = 0 Then
                    calculsimple3.chiffre3.Text = "/"
                    calculsimple3.chiffre4.Text = "/"
                    calculsimple3.resultat2.Text = "/"
                    calculsimple3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculsimple3.chiffre5.Text = "/"
                    calculsimple3.chiffre6.Text = "/"
                    calculsimple3.resultat3.Text = "/"
                    calculsimple3.resultat3.Enabled = False
                End If
                ' total is disabled only when both optional lines are absent.
                If trd3 = 0 And trh3 = 0 Then
                    calculsimple3.total.Text = "/"
                    calculsimple3.total.Enabled = False
                End If
                ' The label rule is the same as in the other modes.
                If chiffremultiple = 1 Then
                    calculsimple3.m1.Text = nombrechiffre & " x"
                    calculsimple3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculsimple3.m3.Text = nombrechiffre & " x"
                        calculsimple3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculsimple3.m5.Text = nombrechiffre & " x"
                        calculsimple3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'gestion compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts accepted drops. It is reached only when a mode snapped and
            ' no later check exited, and compteur shows the new value.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Nothing snapped, so the tile returns to triangle24_2's position. It is still
            ' enabled, since only a snap disables it.
            triangle24_5.Top = triangle24_2.Top
            triangle24_5.Left = triangle24_2.Left
        End If
    End Sub

End Class
