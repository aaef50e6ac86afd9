Partial Public Class seul
    Inherits Form

    Private Sub triangle14_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_2.MouseUpEvent
        ' Button 2 hides triangle14_2 and brings triangle14_3 to the front. The placement checks
        ' below do not run for triangle14_2 afterwards.
        If e.button = 2 Then
            triangle14_2.Visible = False
            triangle14_3.Visible = True
            triangle14_3.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only button 1 clears _mouseDown. A right-click leaves it as it was.
            _mouseDown = False
        End If
        'on remet à zéro toutes les variables
        trg1 = 0
        ' All nine flags are cleared on every mouse-up. A previous drop's neighbours therefore
        ' cannot make this drop look attached.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed corner numbers of this tile, 9, 6 and 6. Every exercise row pairs
        ' one of them with a neighbour's circle.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 6
        'la première étape consiste en la création de l'opération potentielle de la tablette group1
        'ici on est dans la case du premier triangle
        'on doit tester tous les triangles de la Panel1 pour savoir si l'un a la même position que triangle14_2
        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are matched for the colour checks. Step 4 handles the
            ' even ones.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every control of Panel1 is walked for each of 61 × 3 = 183 names. One step
                ' therefore makes 183 times the control count name comparisons.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then 'on repère le triangle
                        ' Only disabled controls count as tiles already on the board. The drop
                        ' counts only when the tile's top edge is more than one tile height above
                        ' socle1.Top; otherwise no snap happens in this step.
                        If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the rest, because a length past the end of the string is cut short.
                            ' For "triangle5_3" the key becomes "coul5_3d". The last letter picks
                            ' the circle: "d" is the right one, "g" the left one, and "b" is the
                            ' one the vertical checks read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle takes no argument. couleur1 is set right before the
                            ' call and couleur is tested right after it, so this order must be
                            ' kept.
                            couleur_triangle()
                            'la case du triangle est superposée avec celle du triangle_2
                            If triangle14_2.Top - ctrl.Top <= 10 And triangle14_2.Top - ctrl.Top >= -10 And triangle14_2.Left - (ctrl.Left + 30) <= 10 And triangle14_2.Left - (ctrl.Left + 30) >= -10 Then
                                'on teste tous les triangles dont le rond de droite est de la même couleur
                                If couleur = 2 Or couleur = 4 Then
                                    ' This line is reached only when the drop lies within 10 px,
                                    ' on both axes, of the slot 30 px right of ctrl. For example,
                                    ' with ctrl at Left 100 and Top 200, Left 120 to 140 and Top
                                    ' 190 to 210 are accepted.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also takes no argument. chiffre is set before the
                                    ' call, and chiffred is read after it.
                                    chiffrage()
                                    chiffre2d = chiffred 'chiffred est le chiffre du rond de droite
                                    ' The tile snaps to the exact slot. Steps 2 and 3 therefore
                                    ' compare positions with = rather than a tolerance, and would
                                    ' miss neighbours if this snap were removed.
                                    triangle14_2.Top = ctrl.Top
                                    triangle14_2.Left = ctrl.Left + 30 'on décale le triangle2 sur un triangle en partant de la gauche
                                    ' Disabling the tile marks it as laid. The scans below only
                                    ' consider disabled controls, and step 4 relies on this tile
                                    ' being excluded by name.
                                    triangle14_2.Enabled = False
                                    trg1 = 1
                                Else
                                    'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    ' Leaving here skips the exercise window and the counter. The
                                    ' flags set so far are reset on the next mouse-up.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        'a l'étape 2 on doit tester les triangles dont les ronds de gauche sont de la même couleur
        If trg1 = 1 Then
            ' This runs only after step 1 snapped the tile. Top and Left are now exact, so the
            ' tile 30 px to the right is matched by equality.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then 'on repère le triangle
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                'la case du triangle_2 est superposée avec celle du triangle
                                If triangle14_2.Left + 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                    'on teste tous les triangles dont le rond de gauche est de la même couleur
                                    If couleur = 3 Or couleur = 4 Then
                                        ' The right neighbour's left circle must give couleur 3 or
                                        ' 4. Any other value sends the tile home.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg 'chiffreg est le chiffre du rond de gauche
                                        trd1 = 1
                                    Else
                                        'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        ' Step 1 disabled the tile when it snapped, so Enabled is
                                        ' restored here. Without this the tile would stay disabled
                                        ' at its home spot. The rejection inside step 1 does not
                                        ' set Enabled.
                                        triangle14_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        'a l'étape 3 on teste les triangles qui ont à l'horizonatl la même position que triangle14_2
        If trg1 = 1 Then
            ' This looks for a laid tile exactly 53 px above at the same Left, and compares its
            ' "b" circle against couleur 1 or 4.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then 'on repère le triangle
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                'la case du triangle_2 est superposée avec celle du triangle
                                If triangle14_2.Top - 53 = ctrl3.Top And triangle14_2.Left = ctrl3.Left Then
                                    'on teste tous les triangles dont le rond du haut est de la même couleur
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb 'chiffreb est le chiffre du rond du haut
                                        trh1 = 1
                                    Else
                                        'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        triangle14_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        'étape 4 on teste si il y a des triangles dont toutes les couleurs correspondent
        For h = 1 To 61
            ' This step scans the even suffixes 2, 4 and 6, while the colour steps scan 1, 3 and
            ' 5. Any disabled even-suffixed control at the exact same Top and Left means the slot
            ' is already taken, and the drop is undone.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then 'on repère la tablette
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from rejecting itself. After it snaps,
                            ' triangle14_2 is disabled, carries an even suffix, and sits at
                            ' exactly this position, so without the test it would always match its
                            ' own name.
                            If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And ctrl4.Name <> "triangle14_2" Then
                                triangle14_2.Enabled = True
                                triangle14_2.Top = triangle14_1.Top
                                triangle14_2.Left = triangle14_1.Left
                                triangle14_2.Enabled = True
                                ' Leaving here keeps trg1 at 1, but the method ends before the
                                ' window opens and before the counter is raised. The tile is
                                ' re-enabled so it takes mouse input again.
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' This is reached only when the colour checks passed and step 4 found the slot free. Each
        ' successful drop opens its own new calculseul window.
        If trg1 = 1 Then 'on peut maintenant lancer le triangle
            Dim secondeetapeg As New calculseul
            secondeetapeg.Show()
            ' Timer2 and valide are touched only on a successful drop. No rejection path in this
            ' method changes them.
            Timer2.Enabled = True
            'on affiche l'opération et les images du tablette graphique
            valide.Text = "1"
            If operation = 1 Then
                ' In this branch, row 1 pairs chiffre2d with chiffre1g (9), row 2 pairs chiffre3g
                ' with chiffre1d (6), and row 3 pairs chiffre4b with chiffre1h (6).
                secondeetapeg.chiffre1.Text = chiffre2d 'le nouveau chiffre du rond de gauche du triangle14_2
                secondeetapeg.chiffre2.Text = chiffre1g 'le chiffre du rond de droite du triangle14_1
                secondeetapeg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the answer is not negative. For
                ' example, chiffre2d 4 with chiffre1g 9 shows "9 - 4". When both are equal, the
                ' Else branch gives the same text.
                If chiffre2d > chiffre1g Then
                    secondeetapeg.chiffre1.Text = chiffre2d
                    secondeetapeg.chiffre2.Text = chiffre1g
                Else
                    secondeetapeg.chiffre1.Text = chiffre1g
                    secondeetapeg.chiffre2.Text = chiffre2d
                End If
                secondeetapeg.signe1.Text = "-"
            ElseIf operation = 3 Then
                'une chance sur 2 pour que la multiplication soit inversée
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    secondeetapeg.chiffre1.Text = chiffre2d
                    secondeetapeg.chiffre2.Text = chiffre1g
                Else
                    secondeetapeg.chiffre1.Text = chiffre1g
                    secondeetapeg.chiffre2.Text = chiffre2d
                End If
                secondeetapeg.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger value also goes first, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then
                    secondeetapeg.chiffre1.Text = chiffre2d
                    secondeetapeg.chiffre2.Text = chiffre1g
                Else
                    secondeetapeg.chiffre1.Text = chiffre1g
                    secondeetapeg.chiffre2.Text = chiffre2d
                End If
                secondeetapeg.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. Otherwise the "/"
            ' block further down fills it.
            If trd1 = 1 Then
                If operation = 1 Then
                    secondeetapeg.chiffre3.Text = chiffre3g 'le chiffre du rond de gauche du triangle14_1
                    secondeetapeg.chiffre4.Text = chiffre1d 'le chiffre du rond de gauche du triangle de droite
                    secondeetapeg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        secondeetapeg.chiffre3.Text = chiffre3g
                        secondeetapeg.chiffre4.Text = chiffre1d
                    Else
                        secondeetapeg.chiffre3.Text = chiffre1d
                        secondeetapeg.chiffre4.Text = chiffre3g
                    End If
                    secondeetapeg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    'une chance sur 2 pour que la multiplication soit inversée
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        secondeetapeg.chiffre3.Text = chiffre3g
                        secondeetapeg.chiffre4.Text = chiffre1d
                    Else
                        secondeetapeg.chiffre3.Text = chiffre1d
                        secondeetapeg.chiffre4.Text = chiffre3g
                    End If
                    secondeetapeg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        secondeetapeg.chiffre3.Text = chiffre3g
                        secondeetapeg.chiffre4.Text = chiffre1d
                    Else
                        secondeetapeg.chiffre3.Text = chiffre1d
                        secondeetapeg.chiffre4.Text = chiffre3g
                    End If
                    secondeetapeg.signe2.Text = ":"
                End If
            End If
            If trh1 = 1 Then
                If operation = 1 Then
                    secondeetapeg.chiffre5.Text = chiffre4b 'le chiffre du rond du haut du triangle14_1
                    secondeetapeg.chiffre6.Text = chiffre1h 'le chiffre du rond du haut du triangle du haut
                    secondeetapeg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        secondeetapeg.chiffre5.Text = chiffre4b
                        secondeetapeg.chiffre6.Text = chiffre1h
                    Else
                        secondeetapeg.chiffre5.Text = chiffre1h
                        secondeetapeg.chiffre6.Text = chiffre4b
                    End If
                    secondeetapeg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    'une chance sur 2 pour que la multiplication soit inversée
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        secondeetapeg.chiffre5.Text = chiffre4b
                        secondeetapeg.chiffre6.Text = chiffre1h
                    Else
                        secondeetapeg.chiffre5.Text = chiffre1h
                        secondeetapeg.chiffre6.Text = chiffre4b
                    End If
                    secondeetapeg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        secondeetapeg.chiffre5.Text = chiffre4b
                        secondeetapeg.chiffre6.Text = chiffre1h
                    Else
                        secondeetapeg.chiffre5.Text = chiffre1h
                        secondeetapeg.chiffre6.Text = chiffre4b
                    End If
                    secondeetapeg.signe3.Text = ":"
                End If
            End If

            ' "/" marks a step that does not exist, and its answer box is disabled so nothing can
            ' be entered there.
            If trd1 = 0 Then
                'il n'y a pas de triangle au milieu ce qui implique que l'exercice à résoudre ne comporte pas de deuxième étape
                secondeetapeg.chiffre3.Text = "/"
                secondeetapeg.chiffre4.Text = "/"
                secondeetapeg.resultat2.Text = "/"
                secondeetapeg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                'il n'y a pas de triangle du haut ce qui implique que l'exercice à résoudre ne comporte pas de troisième étape
                secondeetapeg.chiffre5.Text = "/"
                secondeetapeg.chiffre6.Text = "/"
                secondeetapeg.resultat3.Text = "/"
                secondeetapeg.resultat3.Enabled = False
            End If
            ' The total is blanked only when both extra rows are missing. With two or three rows
            ' the window keeps a total.
            If trd1 = 0 And trh1 = 0 Then
                'il n'y a ni triangle du milieu ni du haut ce qui implique que l'exercice à résoudre ne comporte pas de résultat total
                secondeetapeg.total.Text = "/"
                secondeetapeg.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each operand of a shown row gets the label nombrechiffre &
            ' " x". The m labels of absent rows are left as the window has them.
            If chiffremultiple = 1 Then
                secondeetapeg.m1.Text = nombrechiffre & " x"
                secondeetapeg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    secondeetapeg.m3.Text = nombrechiffre & " x"
                    secondeetapeg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    secondeetapeg.m5.Text = nombrechiffre & " x"
                    secondeetapeg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The three placements are tried in a fixed order: right of a laid tile, then left of one,
        ' then below one. A later branch runs only when no earlier branch snapped the tile, so a
        ' drop that fits two ways is always taken as the first.
        If trg1 = 0 Then 'aucun triangle n'a été trouvé de la même couleur que celui qu'on manipule on va donc s'occuper
            'des triangles, dont le rond de gauche est de la même couleur
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'on repère le triangle
                            If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'la case du triangle est superposée avec celle du triangle2
                                If triangle14_2.Top - ctrl.Top <= 10 And triangle14_2.Top - ctrl.Top >= -10 And triangle14_2.Left - (ctrl.Left - 30) <= 10 And triangle14_2.Left - (ctrl.Left - 30) >= -10 Then
                                    'on teste tous les triangles dont le rond de gauche est de la même couleur
                                    If couleur = 3 Or couleur = 4 Then
                                        ' This mirrors step 1 with the slot 30 px left of ctrl.
                                        ' With ctrl at Left 100, a Left of 60 to 80 is accepted.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg 'chiffreg est le chiffre du rond de gauche
                                        triangle14_2.Top = ctrl.Top
                                        triangle14_2.Left = ctrl.Left - 30 'on décale le triangle2 sur un triangle en partant de la droite
                                        triangle14_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and nothing in
                                        ' this method sets it back.
                                        gauche = 1
                                    Else
                                        'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            'on teste les triangles dont les ronds de droite sont de la même couleur
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then 'on repère le triangle
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'la case du triangle_2 est superposée avec celle du triangle
                                    If triangle14_2.Left - 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                        'on teste tous les triangles dont le rond de droite est de la même couleur
                                        If couleur = 2 Or couleur = 4 Then
                                            ' The neighbour exactly 30 px to the left must give
                                            ' couleur 2 or 4 on its right circle.
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred 'chiffred est le chiffre du rond de droite
                                            trd2 = 1
                                        Else
                                            'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'on repère le triangle
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    'la case du triangle_2 est superposée avec celle du triangle
                                    If triangle14_2.Top - 53 = ctrl3.Top And triangle14_2.Left = ctrl3.Left Then
                                        'on teste tous les triangles dont le rond du haut est de la même couleur
                                        If couleur = 1 Or couleur = 4 Then
                                            ' The tile 53 px above is checked on its "b" circle
                                            ' with couleur 1 or 4, the same test as step 3 of the
                                            ' first branch.
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'étape 4 on teste si il y a des triangles dont toutes les couleurs correspondent
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'on repère la tablette
                            If ctrl4.Enabled = False Then
                                If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And ctrl4.Name <> "triangle14_2" Then
                                    triangle14_2.Enabled = True
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    triangle14_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            If trg2 = 1 Then 'on peut maintenant lancer le triangle
                Dim secondeetapegc As New calculseul
                secondeetapegc.Show()
                Timer2.Enabled = True
                'on affiche l'opération et les images du tablette graphique
                valide.Text = "1"
                If operation = 1 Then
                    ' In the left-drop branch, row 1 pairs chiffre2g with chiffre1d (6), row 2
                    ' pairs chiffre3d with chiffre1g (9), and row 3 pairs chiffre4b with chiffre1h
                    ' (6).
                    secondeetapegc.chiffre1.Text = chiffre2g 'le nouveau chiffre du rond de gauche du triangle14_2
                    secondeetapegc.chiffre2.Text = chiffre1d 'le chiffre du rond de droite du triangle14_1
                    secondeetapegc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        secondeetapegc.chiffre1.Text = chiffre2g
                        secondeetapegc.chiffre2.Text = chiffre1d
                    Else
                        secondeetapegc.chiffre1.Text = chiffre1d
                        secondeetapegc.chiffre2.Text = chiffre2g
                    End If
                    secondeetapegc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'une chance sur 2 pour que la multiplication soit inversée
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        secondeetapegc.chiffre1.Text = chiffre2g
                        secondeetapegc.chiffre2.Text = chiffre1d
                    Else
                        secondeetapegc.chiffre1.Text = chiffre1d
                        secondeetapegc.chiffre2.Text = chiffre2g
                    End If
                    secondeetapegc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        secondeetapegc.chiffre1.Text = chiffre2g
                        secondeetapegc.chiffre2.Text = chiffre1d
                    Else
                        secondeetapegc.chiffre1.Text = chiffre1d
                        secondeetapegc.chiffre2.Text = chiffre2g
                    End If
                    secondeetapegc.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        secondeetapegc.chiffre3.Text = chiffre3d 'le chiffre du rond de gauche du triangle14_1
                        secondeetapegc.chiffre4.Text = chiffre1g 'le chiffre du rond de gauche du triangle de droite
                        secondeetapegc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            secondeetapegc.chiffre3.Text = chiffre3d
                            secondeetapegc.chiffre4.Text = chiffre1g
                        Else
                            secondeetapegc.chiffre3.Text = chiffre1g
                            secondeetapegc.chiffre4.Text = chiffre3d
                        End If
                        secondeetapegc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'une chance sur 2 pour que la multiplication soit inversée
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            secondeetapegc.chiffre3.Text = chiffre3d
                            secondeetapegc.chiffre4.Text = chiffre1g
                        Else
                            secondeetapegc.chiffre3.Text = chiffre1g
                            secondeetapegc.chiffre4.Text = chiffre3d
                        End If
                        secondeetapegc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            secondeetapegc.chiffre3.Text = chiffre3d
                            secondeetapegc.chiffre4.Text = chiffre1g
                        Else
                            secondeetapegc.chiffre3.Text = chiffre1g
                            secondeetapegc.chiffre4.Text = chiffre3d
                        End If
                        secondeetapegc.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        secondeetapegc.chiffre5.Text = chiffre4b 'le chiffre du rond du haut du triangle14_1
                        secondeetapegc.chiffre6.Text = chiffre1h 'le chiffre du rond du haut du triangle du haut
                        secondeetapegc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            secondeetapegc.chiffre5.Text = chiffre4b
                            secondeetapegc.chiffre6.Text = chiffre1h
                        Else
                            secondeetapegc.chiffre5.Text = chiffre1h
                            secondeetapegc.chiffre6.Text = chiffre4b
                        End If
                        secondeetapegc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'une chance sur 2 pour que la multiplication soit inversée
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            secondeetapegc.chiffre5.Text = chiffre4b
                            secondeetapegc.chiffre6.Text = chiffre1h
                        Else
                            secondeetapegc.chiffre5.Text = chiffre1h
                            secondeetapegc.chiffre6.Text = chiffre4b
                        End If
                        secondeetapegc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            secondeetapegc.chiffre5.Text = chiffre4b
                            secondeetapegc.chiffre6.Text = chiffre1h
                        Else
                            secondeetapegc.chiffre5.Text = chiffre1h
                            secondeetapegc.chiffre6.Text = chiffre4b
                        End If
                        secondeetapegc.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    'il n'y a pas de triangle au milieu ce qui implique que l'exercice à résoudre ne comporte pas de deuxième étape
                    secondeetapegc.chiffre3.Text = "/"
                    secondeetapegc.chiffre4.Text = "/"
                    secondeetapegc.resultat2.Text = "/"
                    secondeetapegc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    'il n'y a pas de triangle du haut ce qui implique que l'exercice à résoudre ne comporte pas de troisième étape
                    secondeetapegc.chiffre5.Text = "/"
                    secondeetapegc.chiffre6.Text = "/"
                    secondeetapegc.resultat3.Text = "/"
                    secondeetapegc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    'il n'y a ni triangle du milieu ni du haut ce qui implique que l'exercice à résoudre ne comporte pas de résultat total
                    secondeetapegc.total.Text = "/"
                    secondeetapegc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    secondeetapegc.m1.Text = nombrechiffre & " x"
                    secondeetapegc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        secondeetapegc.m3.Text = nombrechiffre & " x"
                        secondeetapegc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        secondeetapegc.m5.Text = nombrechiffre & " x"
                        secondeetapegc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'on repère le triangle
                            If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                'la case du triangle est superposée avec celle du triangle_2
                                If triangle14_2.Top - ctrl.Top - 53 <= 10 And triangle14_2.Top - ctrl.Top - 53 >= -10 And triangle14_2.Left - ctrl.Left <= 10 And triangle14_2.Left - ctrl.Left >= -10 Then
                                    'on teste tous les triangles dont le rond du haut est de la même couleur
                                    If couleur = 1 Or couleur = 4 Then
                                        ' This line is accepted when Top lies 43 to 63 px below
                                        ' ctrl.Top and Left is within 10 px of ctrl.Left. The tile
                                        ' then sits exactly 53 px below ctrl.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile is placed 53 px below ctrl at the same Left.
                                        ' The two side checks that follow compare from this exact
                                        ' spot.
                                        triangle14_2.Top = ctrl.Top + 53 'on décale le triangle2 sur un triangle en partant du bas
                                        triangle14_2.Left = ctrl.Left
                                        triangle14_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        ' This is a rejection during the first placement check.
                                        ' The tile was not disabled for this drop before this
                                        ' point, so Enabled is left alone.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Below a laid tile, the side neighbours are read as follows: the one at Left - 30 by
            ' its right circle, and the one at Left + 30 by its left circle.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then 'on repère le triangle
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'la case du triangle_2 est superposée avec celle du triangle
                                    If triangle14_2.Left - 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                        'on teste tous les triangles dont le rond de droite est de la même couleur
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred 'chiffred est le chiffre du rond de droite
                                            trd3 = 1
                                        Else
                                            'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            ' The tile was disabled when it snapped below, so it
                                            ' is re-enabled before going home. Otherwise it would
                                            ' no longer take mouse input.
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'on repère le triangle
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    'la case du triangle_2 est superposée avec celle du triangle
                                    If triangle14_2.Left + 30 = ctrl3.Left And triangle14_2.Top = ctrl3.Top Then
                                        'on teste tous les triangles dont le rond de gauche est de la même couleur
                                        If couleur = 3 Or couleur = 4 Then
                                            ' The neighbour at Left + 30 must give couleur 3 or 4
                                            ' on its left circle. Its number fills row 3 of this
                                            ' branch.
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            'le triangle ne peut pas être lancé aucun rond n'est de la même couleur
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'étape 4 on teste si il y a des triangles dont toutes les couleurs correspondent
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'on repère la tablette
                            If ctrl4.Enabled = False Then
                                If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And ctrl4.Name <> "triangle14_2" Then
                                    triangle14_2.Enabled = True
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    triangle14_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            If trg3 = 1 Then 'on peut maintenant lancer le triangle
                ' As in the other branches, this opens a fresh window only after the colour checks
                ' and the step 4 slot check have all passed.
                Dim secondeetapegcd As New calculseul
                secondeetapegcd.Show()
                Timer2.Enabled = True
                'on affiche l'opération et les images du tablette graphique
                valide.Text = "1"
                If operation = 1 Then
                    ' In the below-drop branch, row 1 pairs chiffre2b with chiffre1h (6), row 2
                    ' pairs chiffre3d with chiffre1g (9), and row 3 pairs chiffre4g with chiffre1d
                    ' (6).
                    secondeetapegcd.chiffre1.Text = chiffre2b 'le nouveau chiffre du rond de gauche du triangle14_2
                    secondeetapegcd.chiffre2.Text = chiffre1h 'le chiffre du rond de droite du triangle14_1
                    secondeetapegcd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        secondeetapegcd.chiffre1.Text = chiffre2b
                        secondeetapegcd.chiffre2.Text = chiffre1h
                    Else
                        secondeetapegcd.chiffre1.Text = chiffre1h
                        secondeetapegcd.chiffre2.Text = chiffre2b
                    End If
                    secondeetapegcd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'une chance sur 2 pour que la multiplication soit inversée
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        secondeetapegcd.chiffre1.Text = chiffre2b
                        secondeetapegcd.chiffre2.Text = chiffre1h
                    Else
                        secondeetapegcd.chiffre1.Text = chiffre1h
                        secondeetapegcd.chiffre2.Text = chiffre2b
                    End If
                    secondeetapegcd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        secondeetapegcd.chiffre1.Text = chiffre2b
                        secondeetapegcd.chiffre2.Text = chiffre1h
                    Else
                        secondeetapegcd.chiffre1.Text = chiffre1h
                        secondeetapegcd.chiffre2.Text = chiffre2b
                    End If
                    secondeetapegcd.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        secondeetapegcd.chiffre3.Text = chiffre3d 'le chiffre du rond de gauche du triangle14_1
                        secondeetapegcd.chiffre4.Text = chiffre1g 'le chiffre du rond de gauche du triangle de droite
                        secondeetapegcd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            secondeetapegcd.chiffre3.Text = chiffre3d
                            secondeetapegcd.chiffre4.Text = chiffre1g
                        Else
                            secondeetapegcd.chiffre3.Text = chiffre1g
                            secondeetapegcd.chiffre4.Text = chiffre3d
                        End If
                        secondeetapegcd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'une chance sur 2 pour que la multiplication soit inversée
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            secondeetapegcd.chiffre3.Text = chiffre3d
                            secondeetapegcd.chiffre4.Text = chiffre1g
                        Else
                            secondeetapegcd.chiffre3.Text = chiffre1g
                            secondeetapegcd.chiffre4.Text = chiffre3d
                        End If
                        secondeetapegcd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            secondeetapegcd.chiffre3.Text = chiffre3d
                            secondeetapegcd.chiffre4.Text = chiffre1g
                        Else
                            secondeetapegcd.chiffre3.Text = chiffre1g
                            secondeetapegcd.chiffre4.Text = chiffre3d
                        End If
                        secondeetapegcd.signe2.Text = ":"
                    End If


                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        secondeetapegcd.chiffre5.Text = chiffre4g 'le chiffre du rond du haut du triangle14_1
                        secondeetapegcd.chiffre6.Text = chiffre1d 'le chiffre du rond du haut du triangle du haut
                        secondeetapegcd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            secondeetapegcd.chiffre5.Text = chiffre4g
                            secondeetapegcd.chiffre6.Text = chiffre1d
                        Else
                            secondeetapegcd.chiffre5.Text = chiffre1d
                            secondeetapegcd.chiffre6.Text = chiffre4g
                        End If
                        secondeetapegcd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'une chance sur 2 pour que la multiplication soit inversée
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            secondeetapegcd.chiffre5.Text = chiffre4g
                            secondeetapegcd.chiffre6.Text = chiffre1d
                        Else
                            secondeetapegcd.chiffre5.Text = chiffre1d
                            secondeetapegcd.chiffre6.Text = chiffre4g
                        End If
                        secondeetapegcd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            secondeetapegcd.chiffre5.Text = chiffre4g
                            secondeetapegcd.chiffre6.Text = chiffre1d
                        Else
                            secondeetapegcd.chiffre5.Text = chiffre1d
                            secondeetapegcd.chiffre6.Text = chiffre4g
                        End If
                        secondeetapegcd.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    'il n'y a pas de triangle au milieu ce qui implique que l'exercice à résoudre ne comporte pas de deuxième étape
                    secondeetapegcd.chiffre3.Text = "/"
                    secondeetapegcd.chiffre4.Text = "/"
                    secondeetapegcd.resultat2.Text = "/"
                    secondeetapegcd.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    'il n'y a pas de triangle du haut ce qui implique que l'exercice à résoudre ne comporte pas de troisième étape
                    secondeetapegcd.chiffre5.Text = "/"
                    secondeetapegcd.chiffre6.Text = "/"
                    secondeetapegcd.resultat3.Text = "/"
                    secondeetapegcd.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    'il n'y a ni triangle du milieu ni du haut ce qui implique que l'exercice à résoudre ne comporte pas de résultat total
                    secondeetapegcd.total.Text = "/"
                    secondeetapegcd.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    secondeetapegcd.m1.Text = nombrechiffre & " x"
                    secondeetapegcd.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        secondeetapegcd.m3.Text = nombrechiffre & " x"
                        secondeetapegcd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        secondeetapegcd.m5.Text = nombrechiffre & " x"
                        secondeetapegcd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'Normalement le triangle 14 est revenu à sa position d'origine si il a été correctement lancé
        'dans ce cas on passe aux deux lignes supplémentaires pour le compteur
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No branch snapped the tile, so it goes back to triangle14_1's spot. A drop far from
            ' every laid tile, or too close to socle1, ends here.
            triangle14_2.Top = triangle14_1.Top
            triangle14_2.Left = triangle14_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            'tout s'est bien passé et le triangle est revenu à sa place
            'si un triangle a été supprimé
            'on passe à deux lignes supplémentaires qui vont s'afficher
            compteurtriangle += 1
            ' The counter rises at most once per mouse-up, and only when no rejection path
            ' returned first. Every rejection leaves through Exit Sub before this point. A tile
            ' that passed stays where it snapped and stays disabled.
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
