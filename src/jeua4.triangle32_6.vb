' Handles the release of the draggable tile triangle32_6 on Panel1. On release it tries to snap
' the tile beside a tile already placed there, checks that the touching sides carry compatible
' colour codes, and either locks the tile in place or sends it back to the spot of triangle32_1. A
' placed tile is any control with Enabled = False. Three anchors are tried in a fixed order: a
' tile whose right side it joins, then one whose left side it joins, then one lying directly above
' it; each is tried only when the earlier ones found nothing. After anchoring, it collects the
' numbers on the touching sides and opens a calculseul window with one exercise per touching pair.
' Colour and number lookups run through the shared fields couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreb, so each input field must be set before couleur_triangle or
' chiffrage is called.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over the tile. Each Exit Sub after the right-button
    ''' branch first moves the tile to triangle32_1's coordinates. All of these exits skip both the
    ''' exercise window and the counter, so only a release that reaches the end with an anchor
    ''' counts as a placement.
    ''' </summary>
    Private Sub triangle32_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_6.MouseUpEvent
        ' One calculseul window per anchor case: calcul3bis for the first, calcul3 for the second,
        ' calcul4 for the third. The cases exclude each other, so at most one window opens per
        ' release.
        Dim calcul3bis As calculseul
        Dim calcul3 As calculseul
        Dim calcul4 As calculseul
        ' Button 2 (right button) swaps this tile for triangle32_1 at that tile's own position.
        ' The handler leaves here, so no check below runs on a right-button release.
        If e.button = 2 Then
            Me.triangle32_6.Visible = False
            Me.triangle32_1.Visible = True
            ' BringToFront raises triangle32_1 in Panel1's z-order so it sits above overlapping
            ' tiles.
            Me.triangle32_1.BringToFront()
            Exit Sub

        End If
        ' Button 1 ends the drag by clearing _mouseDown. Any other non-right button skips this and
        ' still goes through the placement checks.
        If e.button = 1 Then
            _mouseDown = False

        End If


        'réinitialisation des flags
        trg1 = 0
        ' All nine flags start at 0 so a release never reuses results from an earlier one. trgN
        ' marks that anchor case N matched; trdN and trhN mark its two extra neighbours.
        ' chiffre1g, chiffre1d and chiffre1h are set to 1 here and serve as the second operand
        ' paired with this tile's left, right and top contacts.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1

        ' Anchor case 1: this tile sits 30 units right of a placed tile and touches its "d" side.
        ' Names triangle1_1 to triangle61_5 are generated with odd suffixes 1, 3 and 5 only, so
        ' this tile (suffix 6) and other even-suffix tiles are never anchors.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' Example: a = 12 and b = 3 give the name "triangle12_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' For each generated name every control of Panel1 is checked, so one scan performs
                ' 183 name lookups times the control count. A name with no control simply never
                ' matches.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. The height test rejects
                        ' anchoring near the base: with socle1.Top at 400 and triangle1_1.Height
                        ' at 50, the tile's Top must be under 350.
                        If ctrl.Enabled = False And Me.triangle32_6.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' "triangle12_3" yields the key "coul12_3d" for that tile's "d" side.
                            ' couleur is read after couleur_triangle runs on it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()


                            ' A ±10 window on both axes around the slot 30 units right of the
                            ' anchor. Example: anchor at Top 100, Left 200, with the drop at Top
                            ' 106, Left 236: 106 − 100 = 6 and 236 − 230 = 6, so it matches and
                            ' snaps to (100, 230).
                            If Me.triangle32_6.Top - ctrl.Top <= 10 And Me.triangle32_6.Top - ctrl.Top >= -10 And Me.triangle32_6.Left - (ctrl.Left + 30) <= 10 And Me.triangle32_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts codes 2 and 4. Any other code rejects the drop
                                ' at once, even if a later anchor in the scan could match.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage takes its key from chiffre. chiffred is copied
                                    ' right after the call, because the next lookup overwrites the
                                    ' shared fields.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffre2d is the anchor's "d" number and becomes the first
                                    ' operand of the first exercise line in calcul3bis.
                                    chiffre2d = chiffred
                                    'on replace le triangle
                                    Me.triangle32_6.Top = ctrl.Top
                                    Me.triangle32_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same test the scans
                                    ' apply to other tiles, and stops it from taking further mouse
                                    ' input.
                                    Me.triangle32_6.Enabled = False

                                    'il y a un triangle à gauche


                                    trg1 = 1

                                Else
                                    ' Colour mismatch: the tile goes back to triangle32_1's
                                    ' position and the handler ends without opening a window or
                                    ' changing the counter. Enabled is left as it is.
                                    Me.triangle32_6.Top = Me.triangle32_1.Top
                                    Me.triangle32_6.Left = Me.triangle32_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Looks for a neighbour exactly 30 units right of the snapped tile at the same Top and
        ' checks that tile's "g" side. No tolerance applies, so only a tile that was itself
        ' snapped to the grid is found.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If Me.triangle32_6.Left + 30 = ctrl2.Left And Me.triangle32_6.Top = ctrl2.Top Then
                                    ' "g" sides accept codes 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is the neighbour's "g" number and is paired
                                        ' with chiffre1d on the second exercise line.
                                        chiffre3g = chiffreg

                                        'c'est bon pour le triangle de droite
                                        trd1 = 1

                                    Else
                                        Me.triangle32_6.Top = Me.triangle32_1.Top
                                        Me.triangle32_6.Left = Me.triangle32_1.Left
                                        ' Re-enabling is required because the snap disabled the
                                        ' tile. Without it, the rejected tile would stay
                                        ' undraggable at triangle32_1's position.
                                        Me.triangle32_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'il y a un triangle à droite

        If trg1 = 1 Then
            ' Looks for a neighbour directly above: Top exactly 53 less, same Left, checked on its
            ' "b" side. Example: a tile snapped at Top 153 finds a placed tile at Top 100.
            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                If Me.triangle32_6.Top - 53 = ctrl3.Top And Me.triangle32_6.Left = ctrl3.Left Then
                                    ' "b" sides accept codes 3 and 4. A mismatch here rejects the
                                    ' whole drop, the same way as a mismatch on the side
                                    ' neighbour.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is also filled by the case 2 search. Here it
                                        ' pairs with chiffre1h on the third exercise line.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        Me.triangle32_6.Top = Me.triangle32_1.Top
                                        Me.triangle32_6.Left = Me.triangle32_1.Left
                                        Me.triangle32_6.Enabled = True
                                        ' The same revert as for the side neighbour, so a partly
                                        ' valid drop never stays placed.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'il y a un triangle en bas 
        For h = 1 To 61 Step 1
            ' Overlap check, run whether or not case 1 anchored. Scans the even suffixes 2, 4 and
            ' 6 for a placed tile at exactly this tile's coordinates. This tile's own name has
            ' suffix 6 and is disabled after a snap, so it is excluded by name to avoid matching
            ' itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If Me.triangle32_6.Top = ctrl4.Top And Me.triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                Me.triangle32_6.Enabled = True

                                ' A hit cancels the placement: the tile is moved back and
                                ' re-enabled so it can be dragged again.
                                Me.triangle32_6.Top = Me.triangle32_1.Top
                                Me.triangle32_6.Left = Me.triangle32_1.Left
                                Me.triangle32_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Builds the exercise window for case 1. The first line pairs the anchor's "d" number
        ' chiffre2d with chiffre1g.
        If trg1 = 1 Then
            calcul3bis = New calculseul
            ' Show is non-modal, so the handler carries on and fills the labels after the window
            ' appears.
            calcul3bis.Show()
            ' operation selects the operator. Code 1 gives "+" in fixed order. Codes 2 and 4 give
            ' "-" and ":" with the operand that compares greater placed first. Code 3 gives "x"
            ' with a random order. Any other value leaves the operator and operand labels of that
            ' line untouched.
            If operation = 1 Then
                calcul3bis.chiffre1.Text = chiffre2d
                calcul3bis.chiffre2.Text = chiffre1g
                calcul3bis.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When both values compare equal the Else branch puts chiffre1g first, which
                ' produces the same text.
                If chiffre2d > chiffre1g Then
                    calcul3bis.chiffre1.Text = chiffre2d
                    calcul3bis.chiffre2.Text = chiffre1g
                Else
                    calcul3bis.chiffre1.Text = chiffre1g
                    calcul3bis.chiffre2.Text = chiffre2d
                End If
                calcul3bis.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns values from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd = 0.7 gives Int(2.4)
                ' = 2, which swaps the operands.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul3bis.chiffre1.Text = chiffre2d
                    calcul3bis.chiffre2.Text = chiffre1g
                Else
                    calcul3bis.chiffre1.Text = chiffre1g
                    calcul3bis.chiffre2.Text = chiffre2d
                End If
                calcul3bis.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul3bis.chiffre1.Text = chiffre2d
                    calcul3bis.chiffre2.Text = chiffre1g
                Else
                    calcul3bis.chiffre1.Text = chiffre1g
                    calcul3bis.chiffre2.Text = chiffre2d
                End If
                calcul3bis.signe1.Text = ":"
            End If
            ' The second line is filled only when the right-hand neighbour was found: its "g"
            ' number chiffre3g with chiffre1d, under the same operator rules as the first line.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul3bis.chiffre3.Text = chiffre3g
                    calcul3bis.chiffre4.Text = chiffre1d
                    calcul3bis.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The operand that compares greater goes first, exactly as on the first line.
                    If chiffre3g > chiffre1d Then
                        calcul3bis.chiffre3.Text = chiffre3g
                        calcul3bis.chiffre4.Text = chiffre1d
                    Else
                        calcul3bis.chiffre3.Text = chiffre1d
                        calcul3bis.chiffre4.Text = chiffre3g
                    End If
                    calcul3bis.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each line draws its own random order, so two multiplication lines of one
                    ' window can be ordered differently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3bis.chiffre3.Text = chiffre3g
                        calcul3bis.chiffre4.Text = chiffre1d
                    Else
                        calcul3bis.chiffre3.Text = chiffre1d
                        calcul3bis.chiffre4.Text = chiffre3g
                    End If
                    calcul3bis.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul3bis.chiffre3.Text = chiffre3g
                        calcul3bis.chiffre4.Text = chiffre1d
                    Else
                        calcul3bis.chiffre3.Text = chiffre1d
                        calcul3bis.chiffre4.Text = chiffre3g
                    End If
                    calcul3bis.signe2.Text = ":"
                End If
            End If

            ' The third line comes from the neighbour above: chiffre4b with chiffre1h, under the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul3bis.chiffre5.Text = chiffre4b
                    calcul3bis.chiffre6.Text = chiffre1h
                    calcul3bis.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' The operand that compares greater goes first for both subtraction and
                    ' division.
                    If chiffre4b > chiffre1h Then
                        calcul3bis.chiffre5.Text = chiffre4b
                        calcul3bis.chiffre6.Text = chiffre1h
                    Else
                        calcul3bis.chiffre5.Text = chiffre1h
                        calcul3bis.chiffre6.Text = chiffre4b
                    End If
                    calcul3bis.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3bis.chiffre5.Text = chiffre4b
                        calcul3bis.chiffre6.Text = chiffre1h
                    Else
                        calcul3bis.chiffre5.Text = chiffre1h
                        calcul3bis.chiffre6.Text = chiffre4b
                    End If
                    calcul3bis.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul3bis.chiffre5.Text = chiffre4b
                        calcul3bis.chiffre6.Text = chiffre1h
                    Else
                        calcul3bis.chiffre5.Text = chiffre1h
                        calcul3bis.chiffre6.Text = chiffre4b
                    End If
                    calcul3bis.signe3.Text = ":"
                End If
            End If

            ' A line with no neighbour shows "/" in both operand labels and in its answer box. The
            ' answer box is also disabled so it cannot be edited.
            If trd1 = 0 Then
                calcul3bis.chiffre3.Text = "/"
                calcul3bis.chiffre4.Text = "/"
                calcul3bis.resultat2.Text = "/"
                calcul3bis.resultat2.Enabled = False

            End If
            ' Same blanking for the upper line when no tile sat above.
            If trh1 = 0 Then
                calcul3bis.chiffre5.Text = "/"
                calcul3bis.chiffre6.Text = "/"
                calcul3bis.resultat3.Text = "/"
                calcul3bis.resultat3.Enabled = False

            End If
            ' When only the first line is active, the total box also shows "/" and is disabled. It
            ' stays active whenever at least one extra line exists.
            If trd1 = 0 And trh1 = 0 Then
                calcul3bis.total.Text = "/"
                calcul3bis.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active line's operand labels get the prefix
            ' nombrechiffre followed by " x". Labels on lines blanked with "/" are not touched.
            If chiffremultiple = 1 Then
                calcul3bis.m1.Text = nombrechiffre & " x"
                calcul3bis.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul3bis.m3.Text = nombrechiffre & " x"
                    calcul3bis.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul3bis.m5.Text = nombrechiffre & " x"
                    calcul3bis.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' Anchor case 2, tried only when case 1 found nothing: this tile lies 30 units left of a
        ' placed odd-suffix tile and touches its "g" side.
        If trg1 = 0 Then
            'il n'y a pas de triangle à gauche
            'est il l'angle droit?
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle32_6.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()


                                ' The same ±10 window, now around the slot left of the anchor.
                                ' Example: an anchor at Left 200 gives target Left 170; a drop at
                                ' Left 163 differs by −7 and snaps to 170.
                                If Me.triangle32_6.Top - ctrl.Top <= 10 And Me.triangle32_6.Top - ctrl.Top >= -10 And Me.triangle32_6.Left - (ctrl.Left - 30) <= 10 And Me.triangle32_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' "g" sides accept codes 1 and 4, the same rule as the "g"
                                    ' side check in case 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        'on replace le triangle
                                        Me.triangle32_6.Top = ctrl.Top
                                        Me.triangle32_6.Left = ctrl.Left - 30
                                        Me.triangle32_6.Enabled = False

                                        'il y a un triangle à droite

                                        trg2 = 1
                                        ' gauche is set only here and not read in this handler. It
                                        ' is also not cleared at the top with the other flags.
                                        gauche = 1
                                    Else
                                        ' This rejection leaves Enabled as it is.
                                        Me.triangle32_6.Top = Me.triangle32_1.Top
                                        Me.triangle32_6.Left = Me.triangle32_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Looks for a neighbour exactly 30 units left of the snapped tile at the same Top and
            ' checks its "d" side with codes 2 or 4. Its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If Me.triangle32_6.Left - 30 = ctrl2.Left And Me.triangle32_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            'c'est bon pour le triangle de gauche
                                            trd2 = 1

                                        Else
                                            ' Reverts and re-enables, because the snap in this
                                            ' case disabled the tile.
                                            Me.triangle32_6.Top = Me.triangle32_1.Top
                                            Me.triangle32_6.Left = Me.triangle32_1.Left
                                            Me.triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Checks for a neighbour above, with the same rule as in case 1: Top exactly 53 less,
            ' same Left, "b" side, codes 3 or 4, number in chiffre4b.
            If trg2 = 1 Then
                'il y a un triangle à droite

                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If Me.triangle32_6.Top - 53 = ctrl3.Top And Me.triangle32_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            Me.triangle32_6.Top = Me.triangle32_1.Top
                                            Me.triangle32_6.Left = Me.triangle32_1.Left
                                            Me.triangle32_6.Enabled = True
                                            ' An upper-neighbour mismatch cancels the whole
                                            ' placement here too.
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'il y a un triangle en bas 
            For h = 1 To 61 Step 1
                ' The same overlap rejection as in case 1. It is repeated because this branch may
                ' have snapped the tile to a new slot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle32_6.Top = ctrl4.Top And Me.triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                    Me.triangle32_6.Enabled = True

                                    Me.triangle32_6.Top = Me.triangle32_1.Top
                                    Me.triangle32_6.Left = Me.triangle32_1.Left
                                    Me.triangle32_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'Calcul 

            If trg2 = 1 Then
                ' Exercise window for case 2, with three pairings: the anchor's "g" number
                ' chiffre2g with chiffre1d, the left neighbour's chiffre3d with chiffre1g, and the
                ' upper neighbour's chiffre4b with chiffre1h.
                calcul3 = New calculseul
                calcul3.Show()
                ' Operator choice and operand order follow the same rules as the case 1 window.
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2g
                    calcul3.chiffre2.Text = chiffre1d
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = ":"
                End If
                'il y a 4 cas
                If trd2 = 1 Then
                    ' The second line is filled only when the left neighbour was found. Otherwise
                    ' it is blanked with "/" further down.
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

                ' The third line uses chiffre4b as filled by this case's upper-neighbour search.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Absent lines are blanked and their answer boxes disabled, as in case 1.
                If trd2 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                ' With neither extra neighbour, the total box is disabled as well.
                If trd2 = 0 And trh2 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier prefix goes on the first line always and on the other lines only
                ' when their neighbour exists.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Anchor case 3, tried only when neither side anchor matched: a placed odd-suffix tile
        ' lies directly above, and its "b" side is checked.
        If trg1 = 0 And trg2 = 0 Then


            'Est-ce qu'il y a un angle droit?
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle32_6.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The ±10 window is centred 53 units below the anchor's Top and on
                                ' its Left. Example: anchor Top 100 and a drop at Top 150 give 150
                                ' − 100 − 53 = −3, inside the window, so the tile snaps to Top 153
                                ' at the anchor's Left.
                                If Me.triangle32_6.Top - ctrl.Top - 53 <= 10 And Me.triangle32_6.Top - ctrl.Top - 53 >= -10 And (Me.triangle32_6.Left - ctrl.Left <= 10 And Me.triangle32_6.Left - ctrl.Left >= -10) Then
                                    ' "b" sides accept codes 3 and 4, matching the upper-neighbour
                                    ' checks of the other cases.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Exact snapping here lets the side-neighbour checks below
                                        ' use strict equality.
                                        Me.triangle32_6.Top = ctrl.Top + 53
                                        Me.triangle32_6.Left = ctrl.Left
                                        Me.triangle32_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        Me.triangle32_6.Top = Me.triangle32_1.Top
                                        Me.triangle32_6.Left = Me.triangle32_1.Left
                                        ' Rejection without touching Enabled, as in the other
                                        ' anchor searches.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Looks for a left neighbour of the snapped tile: exactly 30 units left, same Top, "d"
            ' side, codes 2 or 4, number in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If Me.triangle32_6.Left - 30 = ctrl2.Left And Me.triangle32_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            Me.triangle32_6.Top = Me.triangle32_1.Top
                                            Me.triangle32_6.Left = Me.triangle32_1.Left
                                            Me.triangle32_6.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            ' Looks for a right neighbour: exactly 30 units right, same Top, "g" side, codes 1 or
            ' 4, number in chiffre4g. In this case trh3 marks this side neighbour, not a tile
            ' above.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If Me.triangle32_6.Left + 30 = ctrl3.Left And Me.triangle32_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            Me.triangle32_6.Top = Me.triangle32_1.Top
                                            Me.triangle32_6.Left = Me.triangle32_1.Left
                                            Me.triangle32_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            'il y a un triangle en bas 
            For h = 1 To 61 Step 1
                ' The same overlap rejection against even-suffix tiles, applied to the position
                ' set by this case's snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle32_6.Top = ctrl4.Top And Me.triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                    Me.triangle32_6.Enabled = True

                                    Me.triangle32_6.Top = Me.triangle32_1.Top
                                    Me.triangle32_6.Left = Me.triangle32_1.Left
                                    Me.triangle32_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul4

            If trg3 = 1 Then
                ' Exercise window for case 3, with three pairings: the upper tile's chiffre2b with
                ' chiffre1h, the left neighbour's chiffre3d with chiffre1g, and the right
                ' neighbour's chiffre4g with chiffre1d.
                calcul4 = New calculseul
                calcul4.Show()
                ' Operator choice and operand order follow the same rules as the other windows.
                If operation = 1 Then
                    calcul4.chiffre1.Text = chiffre2b
                    calcul4.chiffre2.Text = chiffre1h
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul4.chiffre1.Text = chiffre2b
                        calcul4.chiffre2.Text = chiffre1h
                    Else
                        calcul4.chiffre1.Text = chiffre1h
                        calcul4.chiffre2.Text = chiffre2b
                    End If
                    calcul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul4.chiffre1.Text = chiffre2b
                        calcul4.chiffre2.Text = chiffre1h
                    Else
                        calcul4.chiffre1.Text = chiffre1h
                        calcul4.chiffre2.Text = chiffre2b
                    End If
                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul4.chiffre1.Text = chiffre2b
                        calcul4.chiffre2.Text = chiffre1h
                    Else
                        calcul4.chiffre1.Text = chiffre1h
                        calcul4.chiffre2.Text = chiffre2b
                    End If
                    calcul4.signe1.Text = ":"
                End If

                ' The second line is filled only when the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = ":"
                    End If
                End If

                ' The third line is filled only when the right neighbour was found, pairing
                ' chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4g
                        calcul4.chiffre6.Text = chiffre1d
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul4.chiffre5.Text = chiffre4g
                            calcul4.chiffre6.Text = chiffre1d
                        Else
                            calcul4.chiffre5.Text = chiffre1d
                            calcul4.chiffre6.Text = chiffre4g
                        End If
                        calcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul4.chiffre5.Text = chiffre4g
                            calcul4.chiffre6.Text = chiffre1d
                        Else
                            calcul4.chiffre5.Text = chiffre1d
                            calcul4.chiffre6.Text = chiffre4g
                        End If
                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul4.chiffre5.Text = chiffre4g
                            calcul4.chiffre6.Text = chiffre1d
                        Else
                            calcul4.chiffre5.Text = chiffre1d
                            calcul4.chiffre6.Text = chiffre4g
                        End If
                        calcul4.signe3.Text = ":"
                    End If
                End If

                ' Lines with no neighbour are blanked and locked, as in the other windows.
                If trd3 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If
                ' Multiplier prefixes go only on lines that are active.
                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No anchor matched, for example on a drop over empty space or inside the band above
        ' socle1. The tile returns to triangle32_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle32_6.Top = Me.triangle32_1.Top
            Me.triangle32_6.Left = Me.triangle32_1.Left
        End If

        ' A release that reaches this point with an anchor counts as one placed tile.
        ' compteurtriangle is the running total shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
