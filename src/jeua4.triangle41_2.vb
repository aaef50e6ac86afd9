' Handles the release of the draggable tile triangle41_2 on Panel1: any release except a right
' click tries to attach it to a tile already placed, meaning a disabled control named triangleN_1,
' _3 or _5, in three cases tried in order: to that tile's right, to its left, then below it. Each
' facing edge is checked by setting couleur1, calling couleur_triangle and reading couleur; an
' accepted edge's number comes from setting chiffre, calling chiffrage and reading chiffreg,
' chiffred or chiffreb. After anchoring, the two other sides are checked at exact offsets,
' overlaps with even-suffixed tiles are refused, and a new calculseul form lists one exercise per
' touching edge pair. Every refusal puts the tile back at triangle41_1's position, and an accepted
' drop raises compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle41_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_2.MouseUpEvent

        ' In the ActiveX mouse event, 2 is the right button and 1 the left. A right click swaps
        ' this tile for triangle41_3 in front. The placement checks below do not run after a right
        ' release.
        If e.button = 2 Then

            triangle41_2.Visible = False
            triangle41_3.Visible = True
            triangle41_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button value except 2 (a middle click,
        ' say) still runs all the placement logic below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False

        End If


        ' Each tr flag records one edge match for this release: trg* the anchoring neighbour, trd*
        ' and trh* the two extra neighbours, and the digit 1, 2 or 3 says which attachment case
        ' found it. They are cleared first so that a previous release cannot open a form or raise
        ' the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed edge numbers of this tile: left edge (g) 1, right edge (d) 5, upward-facing edge
        ' (h) 1. Each is paired in the calculseul rows with the number of the neighbour edge that
        ' touches it; for example, a neighbour on the left gives its d value, which is shown next
        ' to chiffre1g = 1.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 1

        '(rangée 1,2,3) et rangée "abcd"

        'rangée 1
        For a = 1 To 61 Step 1
            ' Case 1, anchoring to the right of a placed tile: the candidates are controls named
            ' triangleN_1, _3 or _5 with N from 1 to 61. Even suffixes are consulted only by the
            ' overlap check further down.
            For b = 1 To 5 Step 2
                ' The name is rebuilt for every pair, so the search depends on the designer names
                ' following the triangleN_M pattern exactly.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' The whole of Panel1.Controls is walked once for each of the 61 x 3 = 183 names,
                ' so the cost grows with both the name range and the number of controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already placed, which is the same
                        ' state this method gives triangle41_2 when it anchors. The second
                        ' condition requires the tile's Top to be above socle1.Top minus one
                        ' triangle1_1 height, so drops lower than that line never anchor in this
                        ' case.
                        If ctrl.Enabled = False And triangle41_2.Top < (socle1.Top - triangle1_1.Height) Then
                            '_________________________________________
                            '         attention = coulabcd!
                            '                              _________

                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' The edge key is "coul", then the name after its eighth character,
                            ' then a side letter; for triangle12_3, Mid(...,9,12) yields "12_3",
                            ' giving "coul12_3d". The letter d is used because the neighbour's
                            ' right edge faces this tile. couleur is read right after the call, so
                            ' couleur1 must be assigned before it.
                            couleur_triangle()
                            ' This is a ±10 px window around the spot 30 px right of ctrl at the
                            ' same Top. For ctrl at Left 100 and Top 200, a drop with Left
                            ' 120..140 and Top 190..210 passes.
                            If triangle41_2.Top - ctrl.Top <= 10 And triangle41_2.Top - ctrl.Top >= -10 And triangle41_2.Left - (ctrl.Left + 30) <= 10 And triangle41_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A neighbour right edge is accepted for couleur 1 or 4 only. Any
                                ' other value, including 2, 3 or a value outside 1-4, sends the
                                ' tile back in the Else.
                                If couleur = 1 Or couleur = 4 Then
                                    'si indispensable à la retenue ou à l'addition verticale
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage gets the same key through chiffre, and its result
                                    ' is taken from chiffred here. Other sides read chiffreg or
                                    ' chiffreb, so chiffre must be reset before every call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is snapped to the exact offset so that the
                                    ' exact-equality tests for the other neighbours, and the
                                    ' overlap check, compare whole positions.
                                    triangle41_2.Top = ctrl.Top
                                    triangle41_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, so later scans and other
                                    ' handlers see it like any other placed tile.
                                    triangle41_2.Enabled = vbFalse
                                    ' The scans keep running after a match, so a later placed
                                    ' control that also passes the ±10 px window would overwrite
                                    ' chiffre2d and re-snap the tile.
                                    trg1 = 1

                                Else
                                    ' On a refused edge the tile goes back to triangle41_1's
                                    ' position and the method exits with every flag at 0, so no
                                    ' form opens and the counter stays unchanged. Enabled is not
                                    ' touched here.
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If

                        Else
                        End If
                    End If
                Next


            Next
        Next

        ' The second-neighbour check runs only once the tile is anchored, because it compares
        ' exact positions that are only meaningful after the snap.
        If trg1 = 1 Then
            'rangée 2
            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = vbFalse Then


                                ' Here the key ends in g: the neighbour on the right shows its
                                ' left edge to this tile's right edge, chiffre1d.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' There is no tolerance here. The neighbour must sit exactly 30 px
                                ' right at the same Top, which matches when both tiles were
                                ' snapped to the same 30 px grid.
                                If triangle41_2.Left + 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top Then
                                    ' A neighbour left edge is accepted for couleur 2 or 4. This
                                    ' is the mirror of the 1-or-4 rule used for right edges.
                                    If couleur = 2 Or couleur = 4 Then
                                        'si indispensable à la retenue ou à l'addition verticale

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later shown against chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg



                                        trd1 = 1
                                    Else
                                        ' A refusal after anchoring moves the tile back and
                                        ' re-enables it, undoing the placed state. The exit skips
                                        ' the form and the counter even though trg1 is already 1.
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left

                                        triangle41_2.Enabled = vbTrue
                                        Exit Sub
                                    End If

                                End If
                            Else
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Third neighbour: the tile whose Top is exactly 53 px higher at the same Left. Its bottom
        ' key (b) faces this tile's upward edge, chiffre1h.
        If trg1 = 1 Then

            'rangée 3
            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = vbFalse Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle41_2.Top - 53 = ctrl3.Top And triangle41_2.Left = ctrl3.Left Then
                                    ' For this vertical pairing any couleur from 1 to 4 is
                                    ' accepted; only a value outside that range refuses the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'si indispensable à la retenue ou à l'addition verticale
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is shared with case 2's third-neighbour check.
                                        ' Only the case that actually runs assigns it before it is
                                        ' displayed.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left

                                        triangle41_2.Enabled = vbTrue
                                        Exit Sub
                                    End If
                                End If

                            Else
                            End If
                        End If
                    Next

                Next
            Next
        End If

        'rangée 4
        For h = 1 To 61 Step 1

            ' Overlap check: placed tiles with even suffixes 2, 4 or 6 are compared against the
            ' tile's exact current position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = vbFalse Then

                            ' The name test keeps the tile from colliding with itself, since it is
                            ' now disabled too. On a collision the tile is sent back and
                            ' re-enabled, and the method exits before any form or counter update,
                            ' even though anchoring flags may already be 1. Both Enabled
                            ' assignments set the same value.
                            If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                triangle41_2.Enabled = vbTrue
                                triangle41_2.Top = triangle41_1.Top
                                triangle41_2.Left = triangle41_1.Left
                                triangle41_2.Enabled = vbTrue

                                Exit Sub
                            End If
                        Else
                        End If
                    End If
                Next

            Next
        Next

        ' The exercise form is built only for an anchored drop; trd1 and trh1 decide which extra
        ' rows hold numbers.
        If trg1 = 1 Then
            '----------------------------------------------calcul seul!

            Dim calculseul1 As New calculseul
            ' A new calculseul instance is created and shown for each accepted drop, and its
            ' fields are filled after Show. Earlier forms stay open.
            calculseul1.Show()

            ' operation selects the sign: 1 '+', 2 '-', 3 'x', 4 ':'. Any other value leaves row
            ' 1's numbers and sign untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction shows the larger number first, so the difference is never negative.
                ' On a tie the Else shows the tile's value first, which gives the same text. For
                ' example, chiffre2d = 3 against chiffre1g = 1 shows "3 - 1".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with about even odds; 1 keeps the neighbour's number first. Randomize reseeds
                ' from the system timer on each call.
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
                ' Division uses the same ordering as subtraction, with the larger number as
                ' dividend. For example, 5 and 1 shows "5 : 1".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour was accepted; otherwise the "/"
            ' block below blanks it.
            If trd1 = 1 Then
                If operation = 1 Then

                    ' Addition keeps the neighbour's number first. The pair is chiffre3g from the
                    ' right neighbour and this tile's right edge, chiffre1d.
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


            ' Row 3 pairs the upper neighbour's bottom value chiffre4b with this tile's upward
            ' edge chiffre1h.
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


            ' A row without a neighbour shows "/" in its operands and result, and its result box
            ' is disabled so it cannot be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = vbFalse
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = vbFalse
            End If


            ' When only row 1 holds a pair, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = vbFalse
            End If

            ' With chiffremultiple = 1 each filled row's operands get a "nombrechiffre x" label
            ' (nombrechiffre 3 gives "3 x"). The m labels of rows without a pair are left as they
            ' are.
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
            '----------------------------------------------fin calcul seul!
        End If



        ' Case 2 runs only when case 1 found no anchor: the tile tries to sit 30 px left of a
        ' placed tile.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_2.Top < (socle1.Top - triangle1_1.Height) Then
                                '_________________________________________
                                '         attention = coulabcd!
                                '                              _________

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                ' The key ends in g because the placed tile's left edge faces this
                                ' tile's right edge, chiffre1d.
                                couleur_triangle()
                                ' This is a ±10 px window around ctrl.Left - 30 at ctrl's Top. For
                                ' ctrl at Left 100, a drop with Left 60..80 passes.
                                If triangle41_2.Top - ctrl.Top <= 10 And triangle41_2.Top - ctrl.Top >= -10 And triangle41_2.Left - (ctrl.Left - 30) <= 10 And triangle41_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The placed tile's left edge is accepted for couleur 2 or 4
                                    ' only, the same rule as in case 1's second-neighbour check.
                                    If couleur = 2 Or couleur = 4 Then
                                        'si indispensable à la retenue ou à l'addition verticale

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_2.Top = ctrl.Top
                                        ' The tile snaps exactly 30 px left of ctrl so that the
                                        ' exact neighbour tests below can match.
                                        triangle41_2.Left = ctrl.Left - 30
                                        triangle41_2.Enabled = vbFalse
                                        trg2 = 1
                                        ' This method sets gauche only here and never clears it,
                                        ' so the value persists across releases.
                                        gauche = 1

                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If

                            Else
                            End If
                        End If
                    Next


                Next
            Next

            ' Second neighbour for case 2: the placed tile exactly 30 px to the left, whose right
            ' edge (d) touches chiffre1g.
            If trg2 = 1 Then
                'rangée 2
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = vbFalse Then


                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle41_2.Left - 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top Then
                                        ' A right edge is accepted for couleur 1 or 4, as in case
                                        ' 1's anchor test.
                                        If couleur = 1 Or couleur = 4 Then
                                            'si indispensable à la retenue ou à l'addition verticale

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d is shared with case 3's left-neighbour
                                            ' check, and each case sets it before use.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left

                                            triangle41_2.Enabled = vbTrue
                                            Exit Sub
                                        End If
                                    End If
                                Else
                                End If
                            End If
                        Next

                    Next
                Next
            End If



            ' The upper neighbour is checked the same way as in case 1: exactly 53 px above at the
            ' same Left, with the b key and any couleur from 1 to 4.
            If trg2 = 1 Then

                'rangée 3
                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = vbFalse Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle41_2.Top - 53 = ctrl3.Top And triangle41_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'si indispensable à la retenue ou à l'addition verticale
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left

                                            triangle41_2.Enabled = vbTrue
                                            Exit Sub
                                        End If
                                    End If

                                Else
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            'rangée 4
            For h = 1 To 61 Step 1

                ' The overlap check runs whenever case 1 did not anchor, even if case 2 found
                ' nothing. A disabled tile that sits exactly at this position can still send the
                ' tile back.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = vbFalse Then
                                If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                    triangle41_2.Enabled = vbTrue
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    triangle41_2.Enabled = vbTrue

                                    Exit Sub
                                End If
                            Else
                            End If
                        End If
                    Next

                Next
            Next




            ' The pairs in this form differ from case 1: row 1 is chiffre2g against chiffre1d, row
            ' 2 is chiffre3d against chiffre1g, and row 3 is chiffre4b against chiffre1h.
            If trg2 = 1 Then
                '----------------------------------------------calcul seul!
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    ' With addition the placed tile's number is written first, followed by this
                    ' tile's right-edge value of 5.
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

                ' Row 2 is present only if the left-hand neighbour matched (trd2); the ordering
                ' rules per operation are the same as in row 1.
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


                ' Row 3 exists only when a tile sits exactly 53 px above.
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


                ' Missing rows are blanked with "/" and their result boxes disabled, exactly as in
                ' case 1's form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = vbFalse
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = vbFalse
                End If


                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = vbFalse
                End If

                ' Operand labels are added only for rows that hold a pair, as in case 1.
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
                '----------------------------------------------fin calcul seul!

            End If
        End If


        ' Case 3 runs only when neither side anchoring matched: the tile tries to sit directly
        ' below a placed tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height guard against socle1 applies, so a drop below that
                            ' line cannot anchor here either.
                            If ctrl.Enabled = False And triangle41_2.Top < (socle1.Top - triangle1_1.Height) Then
                                '_________________________________________
                                '         attention = coulabcd!
                                '                              _________

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                ' The key ends in b because the placed tile's bottom edge faces
                                ' this tile's upward edge, chiffre1h. The next test is a ±10 px
                                ' window around ctrl.Top + 53 at ctrl's Left; for ctrl at Top 200
                                ' and Left 100, a tile Top of 243..263 with Left 90..110 passes.
                                couleur_triangle()
                                'triangle41_2  bonVD ctrl1  mauvaisVD, il faut pour cela que le triangle41_2 se trouve en position ctrl1.top+hauteur du triangle.
                                If triangle41_2.Top - ctrl.Top - 53 <= 10 And triangle41_2.Top - ctrl.Top - 53 >= -10 And triangle41_2.Left - ctrl.Left <= 10 And triangle41_2.Left - ctrl.Left >= -10 Then

                                    ' A vertical pairing accepts any couleur from 1 to 4; anything
                                    ' else sends the tile back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'si indispensable à la retenue ou à l'addition verticale

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile snaps exactly 53 px below ctrl, the same
                                        ' vertical step the other cases use to look for a tile
                                        ' above.
                                        triangle41_2.Top = ctrl.Top + 53
                                        triangle41_2.Left = ctrl.Left
                                        triangle41_2.Enabled = vbFalse
                                        trg3 = 1

                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If

                            Else
                            End If
                        End If
                    Next


                Next
            Next

            ' Second neighbour for case 3: the placed tile exactly 30 px left (key d, couleur 1 or
            ' 4), whose value is paired with chiffre1g.
            If trg3 = 1 Then
                'rangée 2
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = vbFalse Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle41_2.Left - 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'si indispensable à la retenue ou à l'addition verticale
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left

                                            triangle41_2.Enabled = vbTrue
                                            Exit Sub
                                        End If
                                    End If

                                Else
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' This block checks the right-hand neighbour exactly 30 px right (key g, couleur 2 or
            ' 4), paired with chiffre1d. No tile above is sought because the upward edge is
            ' already paired with the anchor.
            If trg3 = 1 Then
                'rangée 3
                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = vbFalse Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle41_2.Left + 30 = ctrl3.Left And triangle41_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'si indispensable à la retenue ou à l'addition verticale
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left

                                            triangle41_2.Enabled = vbTrue
                                            Exit Sub
                                        End If
                                    End If

                                Else
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'rangée 4
            For h = 1 To 61 Step 1

                ' The overlap check runs again for case 3, whether or not it anchored.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = vbFalse Then

                                If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                    triangle41_2.Enabled = vbTrue
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    triangle41_2.Enabled = vbTrue
                                    Exit Sub

                                End If
                            Else
                            End If
                        End If
                    Next

                Next
            Next



            ' The form pairs differ again: row 1 is chiffre2b against chiffre1h, row 2 is
            ' chiffre3d against chiffre1g, and row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then
                '----------------------------------------------calcul seul!

                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    ' With addition the upper tile's bottom value is written first, followed by
                    ' this tile's upward value of 1.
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

                ' Row 2 holds the left neighbour's right value against this tile's left value,
                ' which is 1.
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


                ' Row 3 holds the right neighbour's left value chiffre4g against this tile's right
                ' value, which is 5.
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


                ' Rows without a neighbour are blanked and disabled in the same way as in the
                ' other two forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = vbFalse
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = vbFalse
                End If


                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = vbFalse
                End If

                ' Labels follow the same rule as in the other cases and are set only on filled
                ' rows.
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
                '----------------------------------------------fin calcul seul!

            End If
        End If

        ' If no case anchored, the tile returns to triangle41_1's position. Enabled is left as is,
        ' because a tile that never anchored was never disabled by this method.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_2.Top = triangle41_1.Top
            triangle41_2.Left = triangle41_1.Left

        End If

        ' Each accepted drop adds exactly 1, since only one case can anchor per release. Refusals
        ' exit earlier and never reach this point. The count is written to compteur.Text through
        ' implicit conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
