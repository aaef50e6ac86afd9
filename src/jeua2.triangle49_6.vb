' Handles the release of the draggable triangle49_6 tile. A right click swaps it for triangle49_1;
' any other button tries to snap the tile against a fixed odd-numbered tile, first to its right,
' then to its left, then beneath it, and the first mode that snaps decides the drop. Each test
' asks for a colour code and a digit by setting the shared name fields couleur1 and chiffre, then
' calling couleur_triangle() and chiffrage(), and reading couleur and chiffred/chiffreg/chiffreb
' afterwards. Once snapped, other fixed odd tiles touching the tile's remaining edges are read the
' same way. The drop is undone if a neighbour's colour is refused or a fixed even-numbered tile
' already sits on the same spot. An accepted drop opens a calculseul form with one operation per
' touching edge and increments the shared tile counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' All intermediate results live in form-level fields (the trg/trd/trh flags and the chiffre*
    ''' digits), so this handler resets what it needs before searching, and its effects are the
    ''' tile's position, its Enabled state, a calculseul form and the counter. Enabled = False is
    ''' the marker for a tile fixed on the board; both the anchors and this tile after a snap are
    ''' recognised by it.
    ''' </summary>
    Private Sub triangle49_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_6.MouseUpEvent
        ' A right click swaps this tile for triangle49_1 without moving anything. The placement
        ' checks below do not run on triangle49_6 while it is hidden.
        If e.button = 2 Then
            ' Button code 2 is the right mouse button. The handler ends here, so a swap never runs
            ' a placement test, never opens a form and never counts toward the counter.
            triangle49_6.Visible = False
            triangle49_1.Visible = True
            ' BringToFront keeps triangle49_1 drawn above any tile overlapping its position.
            triangle49_1.BringToFront()
            Exit Sub
        End If

        ' Code 1 is the left button and only it clears the drag flag; a release with any code
        ' other than 1 or 2 still runs the placement tests below.
        If e.button = 1 Then
            ' fin du draganddrop
            _mouseDown = False
        End If

        ' Each triple of flags belongs to one placement mode (1 = snapped to the right of an
        ' anchor, 2 = to its left, 3 = below it). trg marks the snap, trd a side neighbour and trh
        ' the third edge's neighbour. They must be zeroed here because the code below only ever
        ' sets them to 1, and stale values from a previous drop would add rows to the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The tile's own digits for its left, right and top edges. Each is paired with the digit
        ' of the neighbour edge touching it; for example, an anchor on the tile's left is shown
        ' beside chiffre1g, which is 2.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 1

        ' First mode. The loops build every name triangle1_1 to triangle61_5 with an odd suffix
        ' (1, 3, 5), 183 names in all. Each name is looked up by walking all of Panel1.Controls,
        ' so one pass costs 183 times the number of controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only fixed tiles (Enabled False) act as anchors, and only while the
                        ' dragged tile is higher than socle1 by more than one tile height. For
                        ' example, socle1.Top 500 with a height of 53 needs a Top below 447.
                        If ctrl.Enabled = False And triangle49_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d", the entry for the anchor's right
                            ' edge that couleur_triangle() evaluates into couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'couleur droit
                            couleur_triangle()

                            ' The snap window is ±10 px around the spot 30 px right of the anchor.
                            ' An anchor at Left 100, Top 200 and a tile at Left 135, Top 195 give
                            ' differences of 5 and -5, so the tile snaps to Left 130, Top 200.
                            If triangle49_6.Top - ctrl.Top <= 10 And triangle49_6.Top - ctrl.Top >= -10 And triangle49_6.Left - (ctrl.Left + 30) <= 10 And triangle49_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's right edge accepts codes 1 to 4. Any other code
                                ' sends the tile home and ends the handler before a flag is set,
                                ' so the counter does not move.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'chiffre droit
                                    ' chiffrage() reads the name in chiffre and leaves the
                                    ' right-edge digit in chiffred. It is kept as chiffre2d
                                    ' because the next calls overwrite chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact grid coordinates are needed because the neighbour and
                                    ' occupancy tests below compare positions with = and would
                                    ' miss by even one pixel.
                                    triangle49_6.Top = ctrl.Top
                                    triangle49_6.Left = ctrl.Left + 30
                                    ' The loops keep scanning after a snap, so the remaining
                                    ' anchors are tested against the tile's new position.
                                    triangle49_6.Enabled = False 'désactivation tirangle
                                    'triangle bon dans le alvatra
                                    'afin de marquer les points
                                    trg1 = 1
                                Else
                                    'triangle bon sur le alvatra
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    ' Leaving here skips the form and the counter, so a refused
                                    ' colour on the anchor cancels the whole drop.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next



        'triangle droit
        If trg1 = 1 Then
            ' Right-side neighbour, tested only after a snap. A fixed odd tile exactly 30 px to
            ' the right on the same Top touches the tile's right edge, so that tile's left-edge
            ' entry, ending in "g", is read.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' si le chiffre du triangle de droite n'est pas visible
                            If ctrl2.Enabled = False Then

                                ' couleur1 now names the neighbour's left edge, e.g. triangle50_1
                                ' gives "coul50_1g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Plain equality works only because the snap above placed the tile
                                ' on exact coordinates.
                                If triangle49_6.Left + 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                    ' et que c'est de la bonne couleur c'est bon
                                    If couleur = 1 Or couleur = 4 Then
                                        'si le chiffre est visible le récupérer
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' The neighbour's left digit lands in chiffreg and is kept
                                        ' as chiffre3g for the second row, where it meets the
                                        ' tile's right digit chiffre1d.
                                        chiffrage()
                                        'décomposition du chiffre 1 pour triangle2 indice 3 gauche
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                        'et alors le trames
                                    Else
                                        'si pas bonne couleur retour au tramesinverses retour au tramesinverses
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        ' The tile was disabled by the snap, so it must be
                                        ' re-enabled here or it would stay fixed at its home
                                        ' position and could no longer be dragged.
                                        triangle49_6.Enabled = True
                                        ' Exiting undoes the drop before the form or the counter
                                        ' is reached.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Upper neighbour, also only after a snap. A fixed odd tile with the same Left and a Top
        ' exactly 53 px smaller touches the tile's top. Its bottom-edge entry, ending in "b", must
        ' have code 3 or 4, or the drop is undone.
        If trg1 = 1 Then
            'triangle inferieur gauche par rapport au triangle actif droit

        For f = 1 To 61
            For g = 1 To 5 Step 2
                triangle3 = "triangle" & f & "_" & g
                For Each ctrl3 In Panel1.Controls
                    If ctrl3.Name = triangle3 Then
                        ' si le chiffre du triangle inferieur gauche n'est pas visible

                        If ctrl3.Enabled = False Then

                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()

                            ' si triangle aligné et même couleur
                            'ici haut gauche par rapport au triangle droit
                            If triangle49_6.Top - 53 = ctrl3.Top And triangle49_6.Left = ctrl3.Left Then
                                'si le chiffre est visible
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                    ' The bottom digit is left in chiffreb and kept as chiffre4b
                                    ' for the third row, paired with the tile's top digit
                                    ' chiffre1h.
                                    chiffrage()
                                    'décomposition du chiffre 1 pour triangle3
                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else
                                    'si pas bonne couleur retour au tramesinverses retour au tramesinverses
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    ' As with the side neighbour, a refused colour here cancels a
                                    ' snap that had already been made.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        End If

        'triangle inferieur droit creation triangle4
        'chiffre restants
        For h = 1 To 61
            ' Occupancy check with the even suffixes 2, 4 and 6. If a fixed even tile already sits
            ' at exactly the tile's coordinates, the spot is taken and the tile goes home
            ' re-enabled. This check runs even when no snap happened in this mode.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        'si le chiffre 4 est affiché et la couleur correcte =trammesinverses() 
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle49_6 is itself in the even
                            ' set (49 and 6). Once disabled by the snap, it would always match its
                            ' own position and reject every drop.
                            If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                'remettre le triangle au départ
                                triangle49_6.Enabled = True
                                triangle49_6.Top = triangle49_1.Top
                                triangle49_6.Left = triangle49_1.Left
                                triangle49_6.Enabled = True
                                'calcul seul
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'calcul seul triangle droit
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each accepted right placement, then
            ' filled. Its first row always exists because trg1 is 1 here.
            Dim c11 As New calculseul
            c11.Show()
            'en fonction de l'exercice
            If operation = 1 Then
                'reecriture de la phrase
                c11.chiffre1.Text = chiffre2d
                ' For addition the anchor's digit comes first and the tile's left digit second, in
                ' a fixed order.
                c11.chiffre2.Text = chiffre1g
                c11.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever operand > ranks higher goes first. For example,
                ' chiffre2d 5 with chiffre1g 2 shows 5 - 2, while 1 with 2 shows 2 - 1, which
                ' keeps numeric differences from going below zero.
                If chiffre2d > chiffre1g Then
                    c11.chiffre1.Text = chiffre2d
                    c11.chiffre2.Text = chiffre1g
                Else
                    c11.chiffre1.Text = chiffre1g
                    c11.chiffre2.Text = chiffre2d
                End If
                c11.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Int(2 * Rnd() + 1) yields 1 or 2 with equal chance, so the two factors of a
                ' multiplication appear in random order. Randomize() reseeds the generator before
                ' each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    c11.chiffre1.Text = chiffre2d
                    c11.chiffre2.Text = chiffre1g
                Else
                    c11.chiffre1.Text = chiffre1g
                    c11.chiffre2.Text = chiffre2d
                End If
                c11.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, with the larger first.
                If chiffre2d > chiffre1g Then
                    c11.chiffre1.Text = chiffre2d
                    c11.chiffre2.Text = chiffre1g
                Else
                    c11.chiffre1.Text = chiffre1g
                    c11.chiffre2.Text = chiffre2d
                End If
                c11.signe1.Text = ":"
            End If
            'test pour savoir si le triangle 3 est toujours present
            If trd1 = 1 Then
                ' The second row is written only when a right neighbour was read. Its digit
                ' chiffre3g faces the tile's right digit chiffre1d, in the same order rules per
                ' operation as the first row.
                If operation = 1 Then
                    'reecriture de la phrase
                    c11.chiffre3.Text = chiffre3g
                    c11.chiffre4.Text = chiffre1d
                    c11.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c11.chiffre3.Text = chiffre3g
                        c11.chiffre4.Text = chiffre1d
                    Else
                        c11.chiffre3.Text = chiffre1d
                        c11.chiffre4.Text = chiffre3g

                    End If
                    c11.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c11.chiffre3.Text = chiffre3g
                        c11.chiffre4.Text = chiffre1d
                    Else
                        c11.chiffre3.Text = chiffre1d
                        c11.chiffre4.Text = chiffre3g
                    End If
                    c11.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c11.chiffre3.Text = chiffre3g
                        c11.chiffre4.Text = chiffre1d
                    Else
                        c11.chiffre3.Text = chiffre1d
                        c11.chiffre4.Text = chiffre3g
                    End If
                    c11.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's bottom digit chiffre4b with the tile's top
            ' digit chiffre1h.
            If trh1 = 1 Then
                'en fonction de l'exercice
                If operation = 1 Then
                    'reecriture de la phrase
                    c11.chiffre5.Text = chiffre4b
                    c11.chiffre6.Text = chiffre1h
                    c11.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c11.chiffre5.Text = chiffre4b
                        c11.chiffre6.Text = chiffre1h
                    Else
                        c11.chiffre5.Text = chiffre1h
                        c11.chiffre6.Text = chiffre4b
                    End If
                    c11.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c11.chiffre5.Text = chiffre4b
                        c11.chiffre6.Text = chiffre1h
                    Else
                        c11.chiffre5.Text = chiffre1h
                        c11.chiffre6.Text = chiffre4b
                    End If
                    c11.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c11.chiffre5.Text = chiffre4b
                        c11.chiffre6.Text = chiffre1h
                    Else
                        c11.chiffre5.Text = chiffre1h
                        c11.chiffre6.Text = chiffre4b
                    End If
                    c11.signe3.Text = ":"
                End If
            End If
            ' A missing side neighbour shows "/" in both operand boxes and its result box.
            ' Disabling the result box leaves only rows with a real pair open for an answer.
            If trd1 = 0 Then
                c11.chiffre3.Text = "/"
                c11.chiffre4.Text = "/"
                c11.resultat2.Text = "/"
                c11.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c11.chiffre5.Text = "/"
                c11.chiffre6.Text = "/"
                c11.resultat3.Text = "/"
                c11.resultat3.Enabled = False
            End If
            ' The total is disabled only when both optional rows are missing, leaving a single
            ' operation.
            If trd1 = 0 And trh1 = 0 Then
                c11.total.Text = "/"
                c11.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand present gets the text nombrechiffre followed
            ' by " x". m1 and m2 always get it; m3 to m6 only when their row was filled.
            If chiffremultiple = 1 Then
                c11.m1.Text = nombrechiffre & " x"
                c11.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c11.m3.Text = nombrechiffre & " x"
                    c11.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c11.m5.Text = nombrechiffre & " x"
                    c11.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second mode, tried only if no right snap happened. The tile is matched against the spot
        ' 30 px left of a fixed odd anchor, where it touches the anchor's left edge, so the "g"
        ' entry is read and only codes 1 or 4 are accepted.
        If trg1 = 0 Then
            'creation triangle gauche jusqu'a ce qu'elle soit trouvé
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'convergence vers le haut avec chiffre à gauche
                                If triangle49_6.Top - ctrl.Top <= 10 And triangle49_6.Top - ctrl.Top >= -10 And triangle49_6.Left - (ctrl.Left - 30) <= 10 And triangle49_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'chiffre gauche
                                        chiffrage()
                                        ' The anchor's left digit is kept as chiffre2g; in the
                                        ' form it meets the tile's right digit chiffre1d, since
                                        ' the anchor lies on that side.
                                        chiffre2g = chiffreg
                                        triangle49_6.Top = ctrl.Top
                                        triangle49_6.Left = ctrl.Left - 30
                                        triangle49_6.Enabled = False 'désactivation tirangle
                                        'triangle bon dans le alvatra
                                        trg2 = 1
                                        ' gauche is set only in this mode, and nothing in this
                                        ' handler reads it back.
                                        gauche = 1
                                    Else

                                        'triangle bon sur le alvatra
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        ' A refused colour sends the tile home and stops before
                                        ' any other mode is tried.
                                        Exit Sub
                                    End If
                                End If


                            End If

                        End If
                    Next
                Next
            Next
            ' Left-side neighbour: a fixed odd tile exactly 30 px further left on the same Top.
            ' Its right edge accepts codes 1 to 4, and its digit, kept as chiffre3d, faces the
            ' tile's left digit chiffre1g.
            If trg2 = 1 Then
                'chercher les autres triangle 6 est correct creation triangle6
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                ' si le chiffre du triangle de droite n'est pas visible
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Equality again relies on the snapped, exact coordinates.
                                    If triangle49_6.Left - 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                        ' et que c'est de la bonne couleur c'est bon
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'si le chiffre est visible le récupérer
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            'décomposition du chiffre 1 pour triangle 2  droit
                                            chiffre3d = chiffred
                                            trd2 = 1
                                            'et alors le trames
                                        Else
                                            'si pas bonne couleur retour au tramesinverses retour au tramesinverses
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour for this mode, with the same rule as in the first mode: same Left,
            ' 53 px above, codes 3 or 4. It reuses chiffre4b, which the first mode cannot have set
            ' in the same drop because that mode did not snap.
            If trg2 = 1 Then
                'triangle inferieur gauche par rapport au triangle gauche actif
                'creation triangle7
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'si le chiffre du triangle inferieur gauche n'est pas visible

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' et que c'est de la bonne couleur c'est bon
                                    'ici haut gauche par rapport au triangle gauche
                                    If triangle49_6.Top - 53 = ctrl3.Top And triangle49_6.Left = ctrl3.Left Then
                                        'si le chiffre est visible
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            'décomposition du chiffre 1 pour triangle3
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            'si pas bonne couleur retour au tramesinverses retour au tramesinverses
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle inferieur droit creation triangle8
            'chiffre restants complement
            For h = 1 To 61
                ' Occupancy check for this mode. It runs whenever the first mode did not snap,
                ' even if this mode did not snap either.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'si le chiffre 4 est affiché et la couleur correcte =trammesinverses() 
                            If ctrl4.Enabled = False Then

                                ' triangle49_6 is excluded by name for the same reason as in the
                                ' first mode.
                                If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                    'remettre le triangle au départ
                                    triangle49_6.Enabled = True
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    'calcul seul
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul seul triangle gauche
            If trg2 = 1 Then

                ' Form for a left placement. The row rules match the right placement's, but the
                ' tile's digits are paired from the other sides: chiffre1d for the anchor and
                ' chiffre1g for the side neighbour.
                Dim c22 As New calculseul
                c22.Show()
                'en fonction de l'exercice
                If operation = 1 Then
                    'reecriture de la phrase
                    c22.chiffre1.Text = chiffre2g
                    c22.chiffre2.Text = chiffre1d
                    c22.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c22.chiffre1.Text = chiffre2g
                        c22.chiffre2.Text = chiffre1d
                    Else
                        c22.chiffre1.Text = chiffre1d
                        c22.chiffre2.Text = chiffre2g
                    End If
                    c22.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c22.chiffre1.Text = chiffre2g
                        c22.chiffre2.Text = chiffre1d
                    Else
                        c22.chiffre1.Text = chiffre1d
                        c22.chiffre2.Text = chiffre2g
                    End If
                    c22.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c22.chiffre1.Text = chiffre2g
                        c22.chiffre2.Text = chiffre1d
                    Else
                        c22.chiffre1.Text = chiffre1d
                        c22.chiffre2.Text = chiffre2g
                    End If
                    c22.signe1.Text = ":"
                End If
                'test pour savoir si le triangle  est toujours present
                If trd2 = 1 Then
                    'en fonction de l'exercice
                    If operation = 1 Then
                        'reecriture de la phrase
                        c22.chiffre3.Text = chiffre3d
                        c22.chiffre4.Text = chiffre1g
                        c22.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction puts the larger value first, e.g. chiffre3d 7 against
                        ' chiffre1g 2 shows 7 - 2.
                        If chiffre3d > chiffre1g Then
                            c22.chiffre3.Text = chiffre3d
                            c22.chiffre4.Text = chiffre1g
                        Else
                            c22.chiffre3.Text = chiffre1g
                            c22.chiffre4.Text = chiffre3d
                        End If
                        c22.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c22.chiffre3.Text = chiffre3d
                            c22.chiffre4.Text = chiffre1g
                        Else
                            c22.chiffre3.Text = chiffre1g
                            c22.chiffre4.Text = chiffre3d
                        End If
                        c22.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c22.chiffre3.Text = chiffre3d
                            c22.chiffre4.Text = chiffre1g
                        Else
                            c22.chiffre3.Text = chiffre1g
                            c22.chiffre4.Text = chiffre3d
                        End If
                        c22.signe2.Text = ":"
                    End If
                End If
                ' The third row reads the upper neighbour again, so chiffre4b meets the top digit
                ' chiffre1h as in the first mode.
                If trh2 = 1 Then
                    'en fonction de l'exercice
                    If operation = 1 Then
                        'reecriture de la phrase
                        c22.chiffre5.Text = chiffre4b
                        c22.chiffre6.Text = chiffre1h
                        c22.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c22.chiffre5.Text = chiffre4b
                            c22.chiffre6.Text = chiffre1h
                        Else
                            c22.chiffre5.Text = chiffre1h
                            c22.chiffre6.Text = chiffre4b
                        End If
                        c22.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c22.chiffre5.Text = chiffre4b
                            c22.chiffre6.Text = chiffre1h
                        Else
                            c22.chiffre5.Text = chiffre1h
                            c22.chiffre6.Text = chiffre4b
                        End If
                        c22.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            c22.chiffre5.Text = chiffre4b
                            c22.chiffre6.Text = chiffre1h
                        Else
                            c22.chiffre5.Text = chiffre1h
                            c22.chiffre6.Text = chiffre4b
                        End If
                        c22.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour show "/" and lock their result boxes, exactly as in the
                ' first mode's form.
                If trd2 = 0 Then
                    c22.chiffre3.Text = "/"
                    c22.chiffre4.Text = "/"
                    c22.resultat2.Text = "/"
                    c22.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c22.chiffre5.Text = "/"
                    c22.chiffre6.Text = "/"
                    c22.resultat3.Text = "/"
                    c22.resultat3.Enabled = False
                End If
                ' The total box is locked only when this placement produced a single operation.
                If trd2 = 0 And trh2 = 0 Then
                    c22.total.Text = "/"
                    c22.total.Enabled = False
                End If
                ' The prefix rule for the operands is the same as in the first mode's form.
                If chiffremultiple = 1 Then
                    c22.m1.Text = nombrechiffre & " x"
                    c22.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c22.m3.Text = nombrechiffre & " x"
                        c22.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c22.m5.Text = nombrechiffre & " x"
                        c22.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third mode, only if neither side snap happened. The tile goes under a fixed odd anchor,
        ' sharing its Left, so it touches the anchor's bottom edge; the "b" entry is read and
        ' codes 3 or 4 are accepted.
        If trg1 = 0 And trg2 = 0 Then
            'creation triangle bas gauche jusqu'a ce que ce soit vrai
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                'convergence vers le haut mais du coté droit
                                If triangle49_6.Top - ctrl.Top - 53 <= 10 And triangle49_6.Top - ctrl.Top - 53 >= -10 And triangle49_6.Left - ctrl.Left <= 10 And triangle49_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'chiffre bas  
                                        chiffrage()
                                        ' The anchor's bottom digit is kept as chiffre2b and later
                                        ' faces the tile's top digit chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle49_6.Top = ctrl.Top + 53
                                        triangle49_6.Left = ctrl.Left
                                        triangle49_6.Enabled = False

                                        trg3 = 1
                                    Else

                                        'triangle bon sur le alvatra
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If
                    Next
                Next
            Next
            ' Left-side neighbour for a tile placed below: an odd tile 30 px to the left on the
            ' same Top gives its right-edge digit (codes 1 to 4) as chiffre3d, paired with
            ' chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                ' si le chiffre du triangle de droite n'est pas visible
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' et que c'est de la bonne couleur c'est bon
                                    If triangle49_6.Left - 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                        'si le chiffre est visible
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            'décomposition du chiffre 1 pour triangle2
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'si pas bonne couleur retour au tramesinverses retour au tramesinverses
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This mode has no upper neighbour to look for, because the anchor already occupies
            ' that edge. The third edge checked is the right side: an odd tile 30 px to the right
            ' whose left entry has code 1 or 4.
            If trg3 = 1 Then
                'triangle inferieur gauche par rapport au triangle gauche trouvé
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'si le chiffre du triangle inferieur gauche n'est pas visible

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' et que c'est de la bonne couleur c'est bon
                                    'droite droit du triangle trouvé en bas à gauche
                                    If triangle49_6.Left + 30 = ctrl3.Left And triangle49_6.Top = ctrl3.Top Then
                                        'si le chiffre est visible
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            ' The digit is kept as chiffre4g, so here the third
                                            ' row pairs a left-edge digit with the tile's right
                                            ' digit chiffre1d instead of using chiffre4b.
                                            chiffrage()
                                            'décomposition du chiffre 1 pour triangle3
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            'si pas bonne couleur retour au tramesinverses retour au tramesinverses
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle inferieur droit creation triangle9
            'chiffre restants dernier
            For h = 1 To 61
                ' Occupancy check for the third mode. It runs whenever neither earlier mode
                ' snapped.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'si le chiffre 4 est affiché et la couleur correcte =trammesinverses() 
                            If ctrl4.Enabled = False Then

                                If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                    'remettre le triangle au départ
                                    triangle49_6.Enabled = True
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    'calcul seul
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul seul triangle inferieur gauche
            If trg3 = 1 Then
                ' Form for a placement below. Its first row faces the anchor's bottom digit
                ' chiffre2b against the tile's top digit chiffre1h.
                Dim c33 As New calculseul
                c33.Show()
                'en fonction de l'exercice
                If operation = 1 Then
                    'reecriture de la phrase
                    c33.chiffre1.Text = chiffre2b
                    c33.chiffre2.Text = chiffre1h
                    c33.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c33.chiffre1.Text = chiffre2b
                        c33.chiffre2.Text = chiffre1h
                    Else
                        c33.chiffre1.Text = chiffre1h
                        c33.chiffre2.Text = chiffre2b
                    End If
                    c33.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c33.chiffre1.Text = chiffre2b
                        c33.chiffre2.Text = chiffre1h
                    Else
                        c33.chiffre1.Text = chiffre1h
                        c33.chiffre2.Text = chiffre2b
                    End If
                    c33.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c33.chiffre1.Text = chiffre2b
                        c33.chiffre2.Text = chiffre1h
                    Else
                        c33.chiffre1.Text = chiffre1h
                        c33.chiffre2.Text = chiffre2b
                    End If
                    c33.signe1.Text = ":"
                End If

                'test pour savoir si le triangle 8 est toujours present
                If trd3 = 1 Then
                    'en fonction de l'exercice
                    If operation = 1 Then
                        'reecriture de la phrase
                        c33.chiffre3.Text = chiffre3d
                        c33.chiffre4.Text = chiffre1g
                        c33.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' For subtraction, for example, chiffre3d 4 and chiffre1g 2 show 4 - 2.
                        If chiffre3d > chiffre1g Then
                            c33.chiffre3.Text = chiffre3d
                            c33.chiffre4.Text = chiffre1g
                        Else
                            c33.chiffre3.Text = chiffre1g
                            c33.chiffre4.Text = chiffre3d
                        End If
                        c33.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c33.chiffre3.Text = chiffre3d
                            c33.chiffre4.Text = chiffre1g
                        Else
                            c33.chiffre3.Text = chiffre1g
                            c33.chiffre4.Text = chiffre3d
                        End If
                        c33.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c33.chiffre3.Text = chiffre3d
                            c33.chiffre4.Text = chiffre1g
                        Else
                            c33.chiffre3.Text = chiffre1g
                            c33.chiffre4.Text = chiffre3d
                        End If
                        c33.signe2.Text = ":"
                    End If

                End If
                ' The third row uses the right neighbour's chiffre4g with the tile's right digit
                ' chiffre1d.
                If trh3 = 1 Then
                    'en fonction de l'exercice
                    If operation = 1 Then
                        'reecriture de la phrase
                        c33.chiffre5.Text = chiffre4g
                        c33.chiffre6.Text = chiffre1d
                        c33.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            c33.chiffre5.Text = chiffre4g
                            c33.chiffre6.Text = chiffre1d
                        Else
                            c33.chiffre5.Text = chiffre1d
                            c33.chiffre6.Text = chiffre4g
                        End If
                        c33.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c33.chiffre5.Text = chiffre4g
                            c33.chiffre6.Text = chiffre1d
                        Else
                            c33.chiffre5.Text = chiffre1d
                            c33.chiffre6.Text = chiffre4g
                        End If
                        c33.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c33.chiffre5.Text = chiffre4g
                            c33.chiffre6.Text = chiffre1d
                        Else
                            c33.chiffre5.Text = chiffre1d
                            c33.chiffre6.Text = chiffre4g
                        End If
                        c33.signe3.Text = ":"
                    End If
                End If
                ' Empty rows and the total are locked with "/" by the same rules as the other two
                ' forms.
                If trd3 = 0 Then
                    c33.chiffre3.Text = "/"
                    c33.chiffre4.Text = "/"
                    c33.resultat2.Text = "/"
                    c33.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c33.chiffre5.Text = "/"
                    c33.chiffre6.Text = "/"
                    c33.resultat3.Text = "/"
                    c33.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c33.total.Text = "/"
                    c33.total.Enabled = False
                End If
                ' The prefix rule matches the other two forms, with m5 and m6 following trh3.
                If chiffremultiple = 1 Then
                    c33.m1.Text = nombrechiffre & " x"
                    c33.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c33.m3.Text = nombrechiffre & " x"
                        c33.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c33.m5.Text = nombrechiffre & " x"
                        c33.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No mode snapped, so the tile only returns to triangle49_1's position. This pass never
        ' disabled it, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            'juste retour au départ
            triangle49_6.Top = triangle49_1.Top
            triangle49_6.Left = triangle49_1.Left
        End If

        'compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Every rejection above exits before this point, so the counter rises by one only for
            ' an accepted placement. compteur shows the new value as text.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
