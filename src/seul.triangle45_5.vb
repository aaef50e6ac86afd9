' Handles the release of the draggable tile triangle45_5: a right-click swaps it for triangle45_6,
' and any other release tries to fit it against a tile already placed in Panel1. Three fits are
' tried in a fixed order: 30 px to the right of a placed tile, then 30 px to its left, then 53 px
' above it. Each later fit runs only when the earlier ones found nothing, so at most one is
' accepted per release. An accepted fit checks up to two more touching tiles and rejects the drop
' if another placed tile sits on the same spot. It then opens a calculseul window filled with
' value pairs from the touching edges, arranged for the current operation. The flags, edge values,
' couleur and mul are form-level, and each release resets or overwrites them.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection moves the tile to the position of triangle45_2 and leaves with Exit Sub
    ''' before the counter is touched, so compteurtriangle and the valide label change only on an
    ''' accepted fit. Placed tiles are recognised by Enabled = False; this handler sets that on
    ''' triangle45_5 when it snaps it, which lets the same scans in other tiles' handlers see it.
    ''' </summary>
    Private Sub triangle45_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_5.MouseUpEvent

        ' A right-click hides this tile and brings triangle45_6 to the front in its place. The drop
        ' checks below do not run.
        If e.button = 2 Then

            triangle45_5.Visible = False
            triangle45_6.Visible = True
            triangle45_6.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown. A middle or other button release skips this but
        ' still runs the placement logic below.
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' The flags record what this release found, one row per fit: trg is the main touching
        ' tile, trd the second side neighbour and trh the tile below. Suffix 1 is the right-of
        ' fit, 2 the left-of fit and 3 the above fit. They must be zeroed first because the fit
        ' blocks and the final counter test read them, and values left from an earlier release
        ' would otherwise carry over.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are this tile's own edge values. Each one is paired in the calculation window with
        ' the value read from the touching edge of a neighbour: chiffre1g with a d edge, chiffre1d
        ' with a g edge, and chiffre1b with an h edge.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 2

        '-----------
        'detection zone supérieure
        '-----------

        For a = 1 To 61

            ' Only even suffixes 2, 4 and 6 are candidates for touching. With a running from 1 to
            ' 61 that is 183 names, and each name triggers a full pass over Panel1.Controls.
            For b = 2 To 6 Step 2

                ' triangle, couleur1, chiffre and the ctrl loop variables are shared form-level
                ' variables, so the later scans reuse and overwrite them.
                triangle = "triangle" & a & "_" & b

                'affectation de la triangle
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A candidate must already be placed (disabled) and its Top must lie above
                        ' socle1.Top minus one tile height. The zone scans use this rule; the
                        ' neighbour scans below test only Enabled.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the "triangle" prefix. For "triangle12_4"
                            ' it yields "12_4", so couleur1 becomes "coul12_4d", naming the d edge
                            ' of that tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test just below reads couleur after this call for the
                            ' edge named in couleur1.
                            couleur_triangle()

                            ' This is a 10 px snap tolerance around the point 30 px to the right
                            ' of the candidate. With the candidate at Left 100, Top 200, a drop at
                            ' Left 135, Top 195 gives differences of 5 and -5, so it passes and
                            ' snaps to Left 130, Top 200. A drop at Left 145 gives 15 and fails.
                            If triangle45_5.Top - ctrl.Top <= 10 And triangle45_5.Top - ctrl.Top >= -10 And _
                                triangle45_5.Left - (ctrl.Left + 30) <= 10 And triangle45_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 2 and 4 are accepted on the d edge in this
                                ' fit. Any other colour on a tile within tolerance rejects the
                                ' whole drop at once.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage is run for the same edge name, and the edge value
                                    ' is then taken from chiffred into chiffre2d for the first row
                                    ' of the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The scan does not stop at a match. A later candidate still
                                    ' within 10 px of the new position snaps the tile again and
                                    ' overwrites chiffre2d.
                                    triangle45_5.Top = ctrl.Top
                                    triangle45_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The neighbour scans
                                    ' below rely on exact pixel equality, which holds only because
                                    ' of this snap.
                                    triangle45_5.Enabled = False

                                    'pour savoir sur quel triangle on va faire quel calcul
                                    trg1 = 1

                                Else

                                    ' A wrong colour sends the tile back to the triangle45_2
                                    ' position. No flag is set, so nothing else runs.
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next ctrl

            Next b

        Next a

        'validation triangle gauche
        '---------------------------

        'Si la gauche a ete valide
        If trg1 = 1 Then

            ' This is the second side neighbour for the right-of fit: a placed tile exactly 30 px
            ' further right, on the same Top. The tolerance is zero because all placed tiles have
            ' been snapped to exact positions.
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    'affectation de la triangle
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The neighbour touches with its g edge, so its colour and value
                                ' are read from the "g" name.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle45_5.Left + 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then

                                    ' The g edge accepts colour codes 1 and 4. A mismatch undoes
                                    ' the fit entirely and re-enables the tile, even though the
                                    ' first match already passed.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second row of
                                        ' the window.
                                        chiffre3g = chiffreg
                                        'variable permettant de savoir si c'est possible ou pas meme si on a valide la triangle 45 5 en dessous on ne valide pas ici
                                        trd1 = 1

                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        triangle45_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next ctrl2

                Next d

            Next c

        End If

        'validation triangle dessous
        '---------------------------

        If trg1 = 1 Then

            ' Below-neighbour check: a placed tile exactly 53 px lower with the same Left. The 53
            ' px step matches the vertical offset used by the above fit further down.
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    'Creation nom de triangle
                    triangle3 = "triangle" & f & "_" & g

                    'affectation de la triangle
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                ' The tile below touches with its h edge.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle45_5.Top + 53 = ctrl3.Top And triangle45_5.Left = ctrl3.Left Then

                                    ' Codes 1 to 4 are all accepted on the h edge. Only a colour
                                    ' outside that range rejects the drop here.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h goes with chiffre1b into the third row of the
                                        ' window.
                                        chiffre4h = chiffreh

                                        'variable permettant de savoir si c'est possible ou pas meme si on a valide la triangle 45 5 en dessous on ne valide pas ici
                                        trh1 = 1

                                    Else
                                        ' The rejection also re-enables triangle45_5, because the
                                        ' right-of snap had disabled it.
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        triangle45_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next ctrl3

                Next g

            Next f

        End If

        '-------------------------------
        'gerer ici 1 cas parmi les 3 meme si il y a 2 triangles valides
        '-------------------------------

        For h = 1 To 61

            ' Occupancy check over odd suffixes 1, 3 and 5: a placed tile at exactly the same Top
            ' and Left means the spot is taken. The name test keeps triangle45_5 from matching
            ' itself.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                'affectation de la triangle
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' This check runs even when no fit was found. In that case the tile is
                            ' still at its raw drop position, and an exact coincidence sends it
                            ' home just as the final block would.
                            If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And _
                                ctrl4.Name <> "triangle45_5" Then

                                ' Enabled is restored so the tile can be dragged again, since the
                                ' snap above had disabled it.
                                triangle45_5.Enabled = True

                                triangle45_5.Top = triangle45_2.Top
                                triangle45_5.Left = triangle45_2.Left
                                triangle45_5.Enabled = True

                                ' Leaving here skips opening the window and incrementing the
                                ' counter, although trg1 may already be 1.
                                Exit Sub

                            End If

                        End If

                    End If

                Next ctrl4

            Next i

        Next h

        'nouvelle fenetre validation triangle du bas
        '--------------------------------------------
        If trg1 = 1 Then

            ' Each accepted fit opens a new calculseul window. Row 1 always holds the main pair;
            ' rows 2 and 3 are filled only when their neighbour was found and are otherwise
            ' blanked below.
            Dim calculdroite As New calculseul
            calculdroite.Show()
            ' Timer2 is started and valide set to "1" before the window fields are filled. Both
            ' are form-level signals read elsewhere.
            Timer2.Enabled = True
            valide.Text = "1"

            ' The operation code selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any
            ' other value leaves row 1's operands and sign as the window created them.
            If operation = 1 Then
                calculdroite.chiffre1.Text = chiffre2d
                calculdroite.chiffre2.Text = chiffre1g
                calculdroite.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first so the expected result is not
                ' negative. For example, chiffre2d = 3 with chiffre1g = 8 shows 8 - 3.
                If chiffre2d > chiffre1g Then
                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g
                Else
                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d
                End If
                calculdroite.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds.
                ' This only randomises which factor is shown first, since the product is the same.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g
                Else
                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d
                End If
                calculdroite.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g
                Else
                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d
                End If
                ' Division also puts the larger value first, the same way as subtraction.
                calculdroite.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g value chiffre3g with this tile's chiffre1d,
            ' using the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculdroite.chiffre3.Text = chiffre3g
                    calculdroite.chiffre4.Text = chiffre1d
                    calculdroite.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d
                    Else
                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g
                    End If
                    calculdroite.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d
                    Else
                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g
                    End If
                    calculdroite.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d
                    Else
                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g
                    End If
                    calculdroite.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the below neighbour's value chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculdroite.chiffre5.Text = chiffre4h
                    calculdroite.chiffre6.Text = chiffre1b
                    calculdroite.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b
                    Else
                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h
                    End If
                    calculdroite.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b
                    Else
                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h
                    End If
                    calculdroite.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b
                    Else
                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h
                    End If
                    calculdroite.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour shows "/" in its operand and result boxes, and the result box is
            ' disabled so nothing can be typed into that row.
            If trd1 = 0 Then
                calculdroite.chiffre3.Text = "/"
                calculdroite.chiffre4.Text = "/"
                calculdroite.resultat2.Text = "/"
                calculdroite.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculdroite.chiffre5.Text = "/"
                calculdroite.chiffre6.Text = "/"
                calculdroite.resultat3.Text = "/"
                calculdroite.resultat3.Enabled = False
            End If
            ' With both extra rows missing, only row 1 is left, and the total box is disabled as
            ' well.
            If trd1 = 0 And trh1 = 0 Then
                calculdroite.total.Text = "/"
                calculdroite.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the label before each active operand shows nombrechiffre
            ' followed by " x". Rows whose neighbour is missing keep their labels unchanged.
            If chiffremultiple = 1 Then
                calculdroite.m1.Text = nombrechiffre & " x"
                calculdroite.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculdroite.m3.Text = nombrechiffre & " x"
                    calculdroite.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculdroite.m5.Text = nombrechiffre & " x"
                    calculdroite.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'Rentre ici si aucune operation n'a ete validee
        If trg1 = 0 Then

            '-----------
            'detection zone gauche
            '-----------

            For a = 1 To 61

                ' Left-of fit: the same zone scan, but the target point is 30 px to the left of
                ' the candidate. This block runs only if the right-of fit found nothing.
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    'affectation de la triangle
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the candidate touches with its g edge, so couleur1 names
                                ' the "g" edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: candidate at Left 200, Top 120 gives a target at Left
                                ' 170. A drop at Left 162, Top 128 gives differences of -8 and 8,
                                ' both within 10, so the tile snaps to Left 170, Top 120.
                                If triangle45_5.Top - ctrl.Top <= 10 And triangle45_5.Top - ctrl.Top >= -10 And _
                                    triangle45_5.Left - (ctrl.Left - 30) <= 10 And triangle45_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The g edge accepts colour codes 1 and 4, the same set as in
                                    ' the neighbour check of the right-of fit.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row 1 of this
                                        ' fit's window.
                                        chiffre2g = chiffreg

                                        triangle45_5.Top = ctrl.Top
                                        triangle45_5.Left = ctrl.Left - 30
                                        triangle45_5.Enabled = False

                                        'pour savoir sur quel triangle on va faire quel calcul
                                        trg2 = 1
                                        ' gauche is set only by this fit and is not reset in this
                                        ' handler, so it stays 1 after later releases.
                                        gauche = 1

                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl

                Next b

            Next a

            'validation triangle droite
            '---------------------------

            'Si la droite a ete valide
            If trg2 = 1 Then

                ' The second side neighbour lies 30 px further left, touching with its d edge.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        'affectation de la triangle
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle45_5.Left - 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then

                                        ' The d edge accepts codes 2 and 4. A mismatch rejects the
                                        ' whole drop, including the fit already found.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d goes with chiffre1g into row 2.
                                            chiffre3d = chiffred
                                            'variable permettant de savoir si c'est possible ou pas meme si on a valide la triangle 45 5 en dessous on ne valide pas ici
                                            trd2 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next ctrl2

                    Next d

                Next c

            End If

            'validation triangle dessous
            '---------------------------

            If trg2 = 1 Then

                ' The below-neighbour check is identical to the right-of fit's, but it sets trh2.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        'Creation nom de triangle
                        triangle3 = "triangle" & f & "_" & g

                        'affectation de la triangle
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle45_5.Top + 53 = ctrl3.Top And triangle45_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            ' This overwrites the shared chiffre4h, which row 3 of
                                            ' this window reads.
                                            chiffre4h = chiffreh

                                            'variable permettant de savoir si c'est possible ou pas meme si on a valide la triangle 45 5 en dessous on ne valide pas ici
                                            trh2 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3

                    Next g

                Next f

            End If

            '-------------------------------
            'gerer ici 1 cas parmi les 3 meme si il y a 2 triangles valides
            '-------------------------------

            For h = 1 To 61

                ' Occupancy check for the left-of fit, with the same exact-position rule as
                ' before.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    'affectation de la triangle
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' As in the right-of branch, this runs whether or not trg2 was
                                ' set.
                                If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And _
                                    ctrl4.Name <> "triangle45_5" Then

                                    triangle45_5.Enabled = True

                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    triangle45_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next ctrl4

                Next i

            Next h

            ' The window for the left-of fit. It mirrors the right-of window, with g and d swapped
            ' on both the touching tile and this tile.
            If trg2 = 1 Then

                'nouvelle fenetre validation triangle du bas gauche
                '----------------------------------------------------------------

                Dim calculseul As New calculseul
                ' The local variable shares the class name calculseul. Inside this block the name
                ' refers to the new window instance.
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Row 1 pairs chiffre2g with chiffre1d. Subtraction and division put the larger
                ' value first, and multiplication picks the order with Rnd.
                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For example, chiffre2g = 9 and chiffre1d = 2 gives 9 - 2; swapping the
                    ' values gives the same display.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"

                End If

                ' Row 2 pairs chiffre3d from the far-left neighbour with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs chiffre4h from the tile below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' A missing row is blanked with "/" and its result box disabled, the same as in
                ' the right-of window.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as before and apply only to rows that
                ' are present.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Above fit: it is tried only when neither side fit succeeded, so this release opens at
        ' most one window.
        If trg1 = 0 And trg2 = 0 Then

            '-----------
            'detection zone superieure
            '-----------

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    'affectation de la triangle
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' The candidate is the tile that would sit below triangle45_5. It must
                            ' still pass the same placed and height filter.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The candidate touches upward with its h edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                'si les triangles sont alignés
                                If triangle45_5.Top - ctrl.Top + 53 <= 10 And triangle45_5.Top - ctrl.Top + 53 >= -10 And _
                                    triangle45_5.Left - ctrl.Left <= 10 And triangle45_5.Left - ctrl.Left >= -10 Then

                                    ' The test above it checks that the tile's Top lies within 10
                                    ' px of ctrl.Top - 53, with Left within 10. For example,
                                    ' ctrl.Top 300 and a drop at Top 250 give 250 - 300 + 53 = 3,
                                    ' which passes. Any of codes 1 to 4 is accepted on the h edge.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row 1 of this
                                        ' window.
                                        chiffre2h = chiffreh

                                        ' The tile is snapped to exactly 53 px above the candidate
                                        ' with the same Left. The side scans that follow rely on
                                        ' this exact position.
                                        triangle45_5.Top = ctrl.Top - 53
                                        triangle45_5.Left = ctrl.Left
                                        triangle45_5.Enabled = False

                                        'pour savoir sur quel triangle on va faire quel calcul
                                        trg3 = 1

                                    Else
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl

                Next b

            Next a

            'Si la superieure a ete valide
            If trg3 = 1 Then

                ' In this fit the side neighbours are the tiles left and right of the snapped
                ' tile, 30 px away on the same Top.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        'affectation de la triangle
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The left neighbour touches with its d edge, and codes 2 and
                                    ' 4 are accepted.
                                    If triangle45_5.Left - 30 = ctrl2.Left And triangle45_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row 2 of this window.
                                            chiffre3d = chiffred

                                            'variable permettant de savoir si c'est possible ou pas meme si on a valide la triangle 45 5 en dessous on ne valide pas ici
                                            trd3 = 1

                                        Else

                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next ctrl2

                    Next d

                Next c

            End If

            ' The right neighbour touches with its g edge and sets the same trd3 flag. Row 2 of
            ' this window reads chiffre3d either way.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        'Creation nom de triangle
                        triangle3 = "triangle" & f & "_" & g

                        'affectation de la triangle
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle45_5.Left + 30 = ctrl3.Left And triangle45_5.Top = ctrl3.Top Then

                                        ' The g edge accepts codes 1 and 4. A mismatch undoes the
                                        ' above fit and re-enables the tile.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            'variable permettant de savoir si c'est possible ou pas meme si on a valide la triangle 45 5 en dessous on ne valide pas ici
                                            trd3 = 1

                                        Else

                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next ctrl3

                    Next g

                Next f

            End If

            '-------------------------------
            'gerer ici 1 cas parmi les 3 meme si il y a 2 triangles valides
            '-------------------------------

            For h = 1 To 61

                ' Occupancy check for the above fit, with the same exact-position rule.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    'affectation de la triangle
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle45_5.Top = ctrl4.Top And triangle45_5.Left = ctrl4.Left And _
                                    ctrl4.Name <> "triangle45_5" Then

                                    triangle45_5.Enabled = True

                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    triangle45_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next ctrl4

                Next i

            Next h

            'nouvelle fenetre validation triangle du haut
            '-------------------------------------------
            If trg3 = 1 Then

                ' The window for the above fit. Row 1 uses chiffre2h and chiffre1b.
                Dim calculhaut As New calculseul
                calculhaut.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' The operation rules match the other two windows: larger value first for "-" and
                ' ":", random order for "x".
                If operation = 1 Then
                    calculhaut.chiffre1.Text = chiffre2h
                    calculhaut.chiffre2.Text = chiffre1b
                    calculhaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h = 4 and chiffre1b = 2 with operation 4 shows 4 : 2.
                    If chiffre2h > chiffre1b Then
                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b
                    Else
                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h
                    End If
                    calculhaut.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b
                    Else
                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h
                    End If
                    calculhaut.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b
                    Else
                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h
                    End If
                    calculhaut.signe1.Text = ":"
                End If

                ' Row 2 pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre3.Text = chiffre3d
                        calculhaut.chiffre4.Text = chiffre1g
                        calculhaut.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = ":"
                    End If
                End If

                ' trh3 is only ever set to 0 in this handler, so within it this block runs only if
                ' that stays otherwise.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre5.Text = chiffre4h
                        calculhaut.chiffre6.Text = chiffre1b
                        calculhaut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b
                        Else
                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h
                        End If
                        calculhaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b
                        Else
                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h
                        End If
                        calculhaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b
                        Else
                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h
                        End If
                        calculhaut.signe3.Text = ":"
                    End If
                End If

                ' Row 2 is blanked when neither side neighbour was found. Row 3 is blanked
                ' whenever trh3 is 0.
                If trd3 = 0 Then
                    calculhaut.chiffre3.Text = "/"
                    calculhaut.chiffre4.Text = "/"
                    calculhaut.resultat2.Text = "/"
                    calculhaut.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculhaut.chiffre5.Text = "/"
                    calculhaut.chiffre6.Text = "/"
                    calculhaut.resultat3.Text = "/"
                    calculhaut.resultat3.Enabled = False
                End If
                ' With trd3 = 0 and trh3 = 0, the total box is disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calculhaut.total.Text = "/"
                    calculhaut.total.Enabled = False
                End If

                ' The multiplier labels appear only on the rows that are present.
                If chiffremultiple = 1 Then
                    calculhaut.m1.Text = nombrechiffre & " x"
                    calculhaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculhaut.m3.Text = nombrechiffre & " x"
                        calculhaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculhaut.m5.Text = nombrechiffre & " x"
                        calculhaut.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        '-------------------------------
        'nouvelle séquence massée wouse up
        '-------------------------------

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter counts accepted fits only. Every rejection left earlier with Exit Sub,
            ' so it cannot reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no fit found, the tile is not snapped and stays enabled. It is returned to the
        ' triangle45_2 position so it does not rest loose on the panel.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            'pour remettre la triangle au bon endroit
            triangle45_5.Top = triangle45_2.Top
            triangle45_5.Left = triangle45_2.Left

        End If

    End Sub

End Class
