Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the drop of triangle22_6. It is tried against a neighbour on its left, then on its
    ''' right, then above, and only the first attempt that snaps goes on to open a calculation
    ''' window. Every rejection puts it back on triangle22_1's position, which is the home spot of
    ''' the stack.
    ''' </summary>
    Private Sub triangle22_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_6.MouseUpEvent
        ' The handler leaves here, so the placement checks below do not run after a right click, on
        ' the now hidden triangle.
        If e.button = 2 Then ' Si on clique droit, ce triangle disparaît et l'autre se fait apparaître au dessus de la pile.
            triangle22_6.Visible = False
            triangle22_1.Visible = True
            triangle22_1.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then  'on réinitialise _mouseDown qui uniquement a servi de marqueur pour savoir si l'utilisateur a cliquer avant le MouseUp uniquement
            _mouseDown = False
        End If

        ' All nine flags must start at 0 on each drop. The second and third attempts run only
        ' while trg1 and trg2 are still 0, and the "/" filling and the counter read them at the
        ' end.
        trg1 = 0 ' On réinitialise les différentes variables utiles pour le contrôle lorsqu'une opératoin est réussie ou non.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the side values of triangle22_6 itself. chiffre1g is paired with a neighbour's
        ' d side, chiffre1d with a g side and chiffre1h with a b side.
        chiffre1g = 5 'on réinitialise valeurs du premier calcul
        chiffre1d = 6
        chiffre1h = 2

        'dans ces boucles imbriquées ci dessous, on vérifie que le triangle est proche d'un autre triangle 
        'pour voir si ces deux triangles sont égaux de couleurs opposées. S'il y a une deuxième boucle...
        For a = 1 To 61
            ' Only odd-numbered triangles (_1, _3, _5) are neighbour candidates, so triangle22_6
            ' can never match itself in these loops.
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                ' Enabled = False is the marker for a triangle already placed on the board. The
                ' socle1 test does not depend on ctrl, so a drop lower than one triangle height
                ' above socle1 matches nothing in this search and ends in the return to the stack
                ' at the end.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        'la condition permet de dire que si le triangle avec lequel on veut le comparer se trouve au dessous de la pile de triangles (il est caché donc Enabled=False), alors cela exécute le
                        'programme plus rapidement. Cela inclue donc la majorité des triangles qui se trouvent sur le socle lui même et non dans la pile. Mais en dessous de la pile.

                        If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8 letters of "triangle", so
                            ' "triangle14_3" gives "coul14_3d". The last letter picks which side
                            ' of that triangle couleur_triangle reads.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle

                            ' couleur1 must be set before this call, and couleur is only
                            ' meaningful after it. The call runs for every placed candidate, even
                            ' one out of range.
                            couleur_triangle()
                            'ensuite on vérifie que le triangle chercher par le programme permet de faire le triangle de phrase c'est a dire : rapproché horizontal et verifciaclement
                            If triangle22_6.Top - ctrl.Top <= 10 And triangle22_6.Top - ctrl.Top >= -10 And triangle22_6.Left - (ctrl.Left + 30) <= 10 And triangle22_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Reached only when the drop lies within 10 px both ways of the
                                ' spot 30 px right of the candidate. For a candidate at Left 100,
                                ' Top 200, drops with Left 120 to 140 and Top 190 to 210 pass.
                                ' Colour 2 or 4 is accepted for this side, 1 or 4 for a g side and
                                ' 3 or 4 for a b side, so 4 fits any side.
                                If couleur = 2 Or couleur = 4 Then ' si les triangles sont de la meme couleur, alors on exécute le programme suivant

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre has to name the same side as couleur1 so that
                                    ' chiffred holds the value of the side facing triangle22_6.
                                    chiffrage() 'on exécute la procédure qui sert à analyser l'image via un pixel qui permet de nous donner la valeur du triangle

                                    chiffre2d = chiffred 'on met la valeur à la variable utile au calcul

                                    ' The snap puts triangle22_6 exactly on the grid, 30 px beside
                                    ' the candidate. The follow-up searches compare positions with
                                    ' = and no tolerance, so they only work from a snapped
                                    ' position.
                                    triangle22_6.Top = ctrl.Top ' On met le nouveau triangle a la position du triangle trouvé
                                    triangle22_6.Left = ctrl.Left + 30
                                    ' Enabled = False marks triangle22_6 as placed, the same
                                    ' marker the searches use for board triangles.
                                    triangle22_6.Enabled = False
                                    ' The loops carry on after a match, so any later candidate in
                                    ' range is tested too, and a wrong colour there still sends
                                    ' the triangle back.
                                    trg1 = 1
                                Else
                                    triangle22_6.Top = triangle22_1.Top ' si les 2 triangles se sont pas dans la même couleur, alors ce triangle retourne à son expression initiale
                                    triangle22_6.Left = triangle22_1.Left
                                    ' Leaving here skips the window and the counter.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'ensuite si trg1 est égal à 1, alors on va traverser le board directement afin de vérifier l'existance des 2 autres triangles.

        If trg1 = 1 Then

            ' Next, the triangle exactly 30 px right of the snapped spot; its g side faces
            ' chiffre1d.
            For c = 1 To 61
                For d = 1 To 5 Step 2


                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle

                                couleur_triangle()

                                If triangle22_6.Left + 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g is paired with chiffre1d in the second row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        ' The snap had set Enabled to False, so it is turned back
                                        ' on to stop counting the triangle as placed.
                                        triangle22_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then

            ' Next, the triangle exactly 53 px above the snapped spot; its b side faces chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2


                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle

                                couleur_triangle()

                                If triangle22_6.Top - 53 = ctrl3.Top And triangle22_6.Left = ctrl3.Left Then 'On vérifie si c'est le troisieme triangle

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        triangle22_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Ensuite, dès qu'en dessous de la pile, on détecte l'existance de 3 triangles, alors l'opération va pouvoir se former.
        'On rappelle les chiffres de chacun des 3 triangle et on pourra les placer dans la nouvelle fenetre qui se met par dessus la fenetre de jeu
        'on leur affecte un temps avant de repartir sur la fenetre de jeu.
        For h = 1 To 61
            ' Even-numbered triangles (_2, _4, _6) are checked for already sitting on the exact
            ' snapped spot. This runs before the window opens, so a taken spot cancels the drop
            ' with no calculation and no count.
            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle22_6 itself is in this range (h = 22, i = 6) and has just
                            ' been disabled by the snap, so its own name is excluded; without that
                            ' it would always find itself and be sent back.
                            If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6" Then

                                triangle22_6.Enabled = True
                                triangle22_6.Top = triangle22_1.Top
                                triangle22_6.Left = triangle22_1.Left
                                triangle22_6.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next
        Next


        If trg1 = 1 Then 'On met les infos qu'il faut selon le type de triangle dans la page du calculseul.
            ' A new calculseul window is made for each successful drop.
            Dim se As calculseul 'ici on créer la nouvelle form qui indiquera le calcul voulu  par 3 triangles

            se = New calculseul
            se.Show() 'on la montre sur la fotm de jeu alvatra

            Timer2.Enabled = True ' Dès que la form calcul seul est apparu, on lance le temps dans cette form

            valide.Text = "1"

            ' Only operation values 1 to 4 fill the first row; any other value leaves chiffre1,
            ' chiffre2 and signe1 as the window set them.
            If operation = 1 Then
                se.chiffre1.Text = chiffre2d
                se.chiffre2.Text = chiffre1g
                se.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first so the difference is never negative. A neighbour
                ' value of 3 against chiffre1g 5 shows "5 - 3"; equal values take the Else branch
                ' with the same result.
                If chiffre2d > chiffre1g Then
                    se.chiffre1.Text = chiffre2d
                    se.chiffre2.Text = chiffre1g
                Else
                    se.chiffre1.Text = chiffre1g
                    se.chiffre2.Text = chiffre2d
                End If
                se.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd is in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and each order shows about
                ' half the time; the product is the same either way.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    se.chiffre1.Text = chiffre2d
                    se.chiffre2.Text = chiffre1g
                Else
                    se.chiffre1.Text = chiffre1g
                    se.chiffre2.Text = chiffre2d
                End If
                se.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Same ordering as for subtraction: the larger value is shown as the dividend.
                If chiffre2d > chiffre1g Then
                    se.chiffre1.Text = chiffre2d
                    se.chiffre2.Text = chiffre1g
                Else
                    se.chiffre1.Text = chiffre1g
                    se.chiffre2.Text = chiffre2d
                End If
                se.signe1.Text = ":"

            End If

            ' The second row exists only when the right-hand triangle was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    se.chiffre3.Text = chiffre3g
                    se.chiffre4.Text = chiffre1d
                    se.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        se.chiffre3.Text = chiffre3g
                        se.chiffre4.Text = chiffre1d
                    Else
                        se.chiffre3.Text = chiffre1d
                        se.chiffre4.Text = chiffre3g
                    End If
                    se.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        se.chiffre3.Text = chiffre3g
                        se.chiffre4.Text = chiffre1d
                    Else
                        se.chiffre3.Text = chiffre1d
                        se.chiffre4.Text = chiffre3g
                    End If
                    se.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        se.chiffre3.Text = chiffre3g
                        se.chiffre4.Text = chiffre1d
                    Else
                        se.chiffre3.Text = chiffre1d
                        se.chiffre4.Text = chiffre3g
                    End If
                    se.signe2.Text = ":"
                End If
            End If

            ' The third row pairs chiffre4b with chiffre1h and exists only when the triangle above
            ' was found.
            If trh1 = 1 Then

                If operation = 1 Then
                    se.chiffre5.Text = chiffre4b
                    se.chiffre6.Text = chiffre1h
                    se.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        se.chiffre5.Text = chiffre4b
                        se.chiffre6.Text = chiffre1h
                    Else
                        se.chiffre5.Text = chiffre1h
                        se.chiffre6.Text = chiffre4b
                    End If
                    se.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        se.chiffre5.Text = chiffre4b
                        se.chiffre6.Text = chiffre1h
                    Else
                        se.chiffre5.Text = chiffre1h
                        se.chiffre6.Text = chiffre4b
                    End If
                    se.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        se.chiffre5.Text = chiffre4b
                        se.chiffre6.Text = chiffre1h
                    Else
                        se.chiffre5.Text = chiffre1h
                        se.chiffre6.Text = chiffre4b
                    End If
                    se.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour shows "/" and its answer box is disabled, so nothing can be
            ' typed there.
            If trd1 = 0 Then
                se.chiffre3.Text = "/"
                se.chiffre4.Text = "/"
                se.resultat2.Text = "/"

                se.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                se.chiffre5.Text = "/"
                se.chiffre6.Text = "/"
                se.resultat3.Text = "/"

                se.resultat3.Enabled = False
            End If


            ' With only the first pair, the total box is disabled too; with two or three rows it
            ' stays usable.
            If trd1 = 0 And trh1 = 0 Then
                se.total.Text = "/"

                se.total.Enabled = False
            End If

            ' m1 and m2 are always filled here. m3 and m4, and m5 and m6, follow the same flags as
            ' the second and third rows.
            If chiffremultiple = 1 Then

                se.m1.Text = nombrechiffre & " x"
                se.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    se.m3.Text = nombrechiffre & " x"
                    se.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    se.m5.Text = nombrechiffre & " x"
                    se.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, only when no left neighbour snapped: a candidate about 30 px to the
        ' right, whose g side faces chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            'la condition permet de dire que si le triangle avec lequel on veut le comparer se trouve au dessous de la pile de triangles (il est caché donc Enabled=False), alors cela exécute le
                            'programme plus rapidement. Cela inclue donc la majorité des triangles qui se trouvent sur le socle lui même et non dans la pile. Mais en dessous de la pile.

                            If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle


                                couleur_triangle()

                                'ensuite on vérifie que le triangle chercher par le programme permet de faire le triangle de phrase c'est a dire : rapproché horizontal et verifciaclement
                                If triangle22_6.Top - ctrl.Top <= 10 And triangle22_6.Top - ctrl.Top >= -10 And triangle22_6.Left - (ctrl.Left - 30) <= 10 And triangle22_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' A g side accepts colour 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then ' si les triangles sont de la meme couleur, alors on exécute le programme suivant

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage() 'on exécute la procédure qui sert à analyser l'image via un pixel qui permet de nous donner la valeur du triangle

                                        chiffre2g = chiffreg 'on met la valeur à la variable utile au calcul

                                        triangle22_6.Top = ctrl.Top ' On met le nouveau triangle a la position du triangle trouvé
                                        ' Snaps 30 px left of the candidate, mirroring the first
                                        ' attempt.
                                        triangle22_6.Left = ctrl.Left - 30
                                        triangle22_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt.
                                        gauche = 1
                                    Else
                                        triangle22_6.Top = triangle22_1.Top ' si les 2 triangles se sont pas dans la même couleur, alors ce triangle retourne à son expression initiale
                                        triangle22_6.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'ensuite si trg2 est égal à 1, alors on va traverser le board directement afin de vérifier l'existance des 2 autres triangles.

            If trg2 = 1 Then


                ' Next, the triangle exactly 30 px left of the snapped spot; its d side faces
                ' chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle

                                    couleur_triangle()

                                    If triangle22_6.Left - 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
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


                ' Same check as in the first attempt for the triangle 53 px above, pairing
                ' chiffre4b with chiffre1h.
                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle

                                    couleur_triangle()

                                    If triangle22_6.Top - 53 = ctrl3.Top And triangle22_6.Left = ctrl3.Left Then 'On vérifie si c'est le troisieme triangle

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same occupancy check as in the first attempt, run before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6" Then

                                    triangle22_6.Enabled = True
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    triangle22_6.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then 'On met les infos qu'il faut selon le type de triangle dans la page du calculseul.

                Dim se As calculseul 'ici on créer la nouvelle form qui indiquera le calcul voulu  par 3 triangles

                se = New calculseul

                se.Show()

                Timer2.Enabled = True ' Dès que la form calcul seul est apparu, on lance le temps dans cette form

                valide.Text = "1"

                ' Here the first row pairs chiffre2g with chiffre1d.
                If operation = 1 Then
                    se.chiffre1.Text = chiffre2g
                    se.chiffre2.Text = chiffre1d
                    se.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        se.chiffre1.Text = chiffre2g
                        se.chiffre2.Text = chiffre1d
                    Else
                        se.chiffre1.Text = chiffre1d
                        se.chiffre2.Text = chiffre2g
                    End If
                    se.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        se.chiffre1.Text = chiffre2g
                        se.chiffre2.Text = chiffre1d
                    Else
                        se.chiffre1.Text = chiffre1d
                        se.chiffre2.Text = chiffre2g
                    End If
                    se.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        se.chiffre1.Text = chiffre2g
                        se.chiffre2.Text = chiffre1d
                    Else
                        se.chiffre1.Text = chiffre1d
                        se.chiffre2.Text = chiffre2g
                    End If
                    se.signe1.Text = ":"

                End If


                ' The second row pairs chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        se.chiffre3.Text = chiffre3d
                        se.chiffre4.Text = chiffre1g
                        se.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            se.chiffre3.Text = chiffre3d
                            se.chiffre4.Text = chiffre1g
                        Else
                            se.chiffre3.Text = chiffre1g
                            se.chiffre4.Text = chiffre3d
                        End If
                        se.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            se.chiffre3.Text = chiffre3d
                            se.chiffre4.Text = chiffre1g
                        Else
                            se.chiffre3.Text = chiffre1g
                            se.chiffre4.Text = chiffre3d
                        End If
                        se.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            se.chiffre3.Text = chiffre3d
                            se.chiffre4.Text = chiffre1g
                        Else
                            se.chiffre3.Text = chiffre1g
                            se.chiffre4.Text = chiffre3d
                        End If
                        se.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then


                    If operation = 1 Then
                        se.chiffre5.Text = chiffre4b
                        se.chiffre6.Text = chiffre1h
                        se.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            se.chiffre5.Text = chiffre4b
                            se.chiffre6.Text = chiffre1h
                        Else
                            se.chiffre5.Text = chiffre1h
                            se.chiffre6.Text = chiffre4b
                        End If
                        se.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            se.chiffre5.Text = chiffre4b
                            se.chiffre6.Text = chiffre1h
                        Else
                            se.chiffre5.Text = chiffre1h
                            se.chiffre6.Text = chiffre4b
                        End If
                        se.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            se.chiffre5.Text = chiffre4b
                            se.chiffre6.Text = chiffre1h
                        Else
                            se.chiffre5.Text = chiffre1h
                            se.chiffre6.Text = chiffre4b
                        End If
                        se.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    se.chiffre3.Text = "/"
                    se.chiffre4.Text = "/"
                    se.resultat2.Text = "/"

                    se.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    se.chiffre5.Text = "/"
                    se.chiffre6.Text = "/"
                    se.resultat3.Text = "/"

                    se.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    se.total.Text = "/"

                    se.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    se.m1.Text = nombrechiffre & " x"
                    se.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        se.m3.Text = nombrechiffre & " x"
                        se.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        se.m5.Text = nombrechiffre & " x"
                        se.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, only when neither side matched: a candidate about 53 px above, and the
        ' triangle snaps 53 px below it. A candidate at Top 100 accepts drops with Top 143 to 163
        ' and Left within 10 px of its own.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            'la condition permet de dire que si le triangle avec lequel on veut le comparer se trouve au dessous de la pile de triangles (il est caché donc Enabled=False), alors cela exécute le
                            'programme plus rapidement. Cela inclue donc la majorité des triangles qui se trouvent sur le socle lui même et non dans la pile. Mais en dessous de la pile.

                            If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle


                                couleur_triangle()

                                'ensuite on vérifie que le triangle chercher par le programme permet de faire le triangle de phrase c'est a dire : rapproché horizontal et verifciaclement
                                If triangle22_6.Top - ctrl.Top - 53 <= 10 And triangle22_6.Top - ctrl.Top - 53 >= -10 And triangle22_6.Left - ctrl.Left <= 10 And triangle22_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then ' si les triangles sont de la meme couleur, alors on exécute le programme suivant
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage() 'on exécute la procédure qui sert à analyser l'image via un pixel qui permet de nous donner la valeur du triangle

                                        chiffre2b = chiffreb 'on met la valeur à la variable utile au calcul

                                        ' The snap puts the triangle exactly 53 px below the
                                        ' candidate, so the side searches below can use exact
                                        ' equality.
                                        triangle22_6.Top = ctrl.Top + 53 ' On met le nouveau triangle a la position du triangle trouvé
                                        triangle22_6.Left = ctrl.Left

                                        triangle22_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle22_6.Top = triangle22_1.Top ' si les 2 triangles se sont pas dans la même couleur, alors ce triangle retourne à son expression initiale
                                        triangle22_6.Left = triangle22_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'ensuite si trg3 est égal à 1, alors on va traverser le board directement afin de vérifier l'existance des 2 autres triangles.
            If trg3 = 1 Then


                ' The triangle exactly 30 px left; its d side faces chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle


                                    couleur_triangle()

                                    If triangle22_6.Left - 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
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

                ' The triangle exactly 30 px right; its g side faces chiffre1d, giving chiffre4g.
                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"  'chaine de caractère pour analyser procédure du dimensionnement couleur.Procédure permet d'analyser la couleur du triangle


                                    couleur_triangle()

                                    If triangle22_6.Left + 30 = ctrl3.Left And triangle22_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same occupancy check again, before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6" Then

                                    triangle22_6.Enabled = True
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    triangle22_6.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then 'On met les infos qu'il faut selon le type de triangle dans la page du calculseul.

                Dim se As calculseul 'ici on créer la nouvelle form qui indiquera le calcul voulu  par 3 triangles

                se = New calculseul

                se.Show()

                Timer2.Enabled = True ' Dès que la form calcul seul est apparu, on lance le temps dans cette form

                valide.Text = "1"

                ' Here the first row pairs chiffre2b with chiffre1h.
                If operation = 1 Then
                    se.chiffre1.Text = chiffre2b
                    se.chiffre2.Text = chiffre1h
                    se.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        se.chiffre1.Text = chiffre2b
                        se.chiffre2.Text = chiffre1h
                    Else
                        se.chiffre1.Text = chiffre1h
                        se.chiffre2.Text = chiffre2b
                    End If
                    se.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        se.chiffre1.Text = chiffre2b
                        se.chiffre2.Text = chiffre1h
                    Else
                        se.chiffre1.Text = chiffre1h
                        se.chiffre2.Text = chiffre2b
                    End If
                    se.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        se.chiffre1.Text = chiffre2b
                        se.chiffre2.Text = chiffre1h
                    Else
                        se.chiffre1.Text = chiffre1h
                        se.chiffre2.Text = chiffre2b
                    End If
                    se.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        se.chiffre3.Text = chiffre3d
                        se.chiffre4.Text = chiffre1g
                        se.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            se.chiffre3.Text = chiffre3d
                            se.chiffre4.Text = chiffre1g
                        Else
                            se.chiffre3.Text = chiffre1g
                            se.chiffre4.Text = chiffre3d
                        End If
                        se.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            se.chiffre3.Text = chiffre3d
                            se.chiffre4.Text = chiffre1g
                        Else
                            se.chiffre3.Text = chiffre1g
                            se.chiffre4.Text = chiffre3d
                        End If
                        se.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            se.chiffre3.Text = chiffre3d
                            se.chiffre4.Text = chiffre1g
                        Else
                            se.chiffre3.Text = chiffre1g
                            se.chiffre4.Text = chiffre3d
                        End If
                        se.signe2.Text = ":"

                    End If
                End If


                ' The third row pairs chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        se.chiffre5.Text = chiffre4g
                        se.chiffre6.Text = chiffre1d
                        se.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            se.chiffre5.Text = chiffre4g
                            se.chiffre6.Text = chiffre1d
                        Else
                            se.chiffre5.Text = chiffre1d
                            se.chiffre6.Text = chiffre4g
                        End If
                        se.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            se.chiffre5.Text = chiffre4g
                            se.chiffre6.Text = chiffre1d
                        Else
                            se.chiffre5.Text = chiffre1d
                            se.chiffre6.Text = chiffre4g
                        End If
                        se.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            se.chiffre5.Text = chiffre4g
                            se.chiffre6.Text = chiffre1d
                        Else
                            se.chiffre5.Text = chiffre1d
                            se.chiffre6.Text = chiffre4g
                        End If
                        se.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    se.chiffre3.Text = "/"
                    se.chiffre4.Text = "/"
                    se.resultat2.Text = "/"

                    se.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    se.chiffre5.Text = "/"
                    se.chiffre6.Text = "/"
                    se.resultat3.Text = "/"

                    se.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    se.total.Text = "/"

                    se.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    se.m1.Text = nombrechiffre & " x"
                    se.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        se.m3.Text = nombrechiffre & " x"
                        se.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        se.m5.Text = nombrechiffre & " x"
                        se.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt snapped, for example after a drop too low over socle1, so the triangle goes
        ' back to the stack. Enabled was never changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle22_6.Top = triangle22_1.Top
            triangle22_6.Left = triangle22_1.Left


        End If


        ' The counter goes up once per drop that snapped, whichever attempt did it. Drops that
        ' ended in an Exit Sub above never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
