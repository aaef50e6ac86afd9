Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle10_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_2.MouseUpEvent
        ' A right click hides this tile and brings Triangle10_3 to the front in its place. The rest
        ' of the handler does not run afterwards, so the position checks below are not made on
        ' triangle10_2.
        If e.button = 2 Then
            triangle10_2.Visible = False
            Triangle10_3.Visible = True
            Triangle10_3.BringToFront()
            Exit Sub
        End If
        ' A left release clears _mouseDown, which ends the drag.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These fields keep their values between drops, so all nine flags are cleared on every
        ' release. Each branch's g/d/h flags decide which exercise rows are filled.
        trg1 = 0 : trd1 = 0 : trh1 = 0 ' indique qu'aucune direction n'a été choisie autour de l'un des chiffres
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' The tile's own side values are reset to the same numbers on every drop. chiffre1g is
        ' paired with the tile on its left, chiffre1d with the one on its right, and chiffre1h
        ' with the one above.
        chiffre1g = 2
        chiffre1d = 7 ' 1ère couleur iniale
        chiffre1h = 3

        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    ' Only disabled controls count as placed tiles, and only odd suffixes 1, 3 and
                    ' 5 are scanned for colours. The height test ignores drops that are not at
                    ' least one tile height above socle1. Each of the 183 names is matched against
                    ' every control in Panel1.
                    If ctrl.Name = triangle AndAlso ctrl.Enabled = False AndAlso triangle10_2.Top < socle1.Top - triangle1_1.Height Then

                        ' Mid from character 9 drops the 8-letter prefix "triangle" and keeps the
                        ' suffix, so "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d".
                        ' A length of 12 past the end just returns the remaining characters.
                        ' couleur1 is set before couleur_triangle() and couleur is read only after
                        ' it, so keep that order.
                        couleur1 = "coul" + Mid(triangle, 9, 12) + "d" 'je numérote la couleur du triangle adjacent sur la droite

                        ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                        ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                        couleur_triangle()

                        ' The snap window is ±10 px on both axes around the slot 30 px right of
                        ' the found tile. With ctrl at Left 100 and Top 200, a drop with Left
                        ' 120..140 and Top 190..210 snaps to exactly 130, 200.
                        If triangle10_2.Top - ctrl.Top <= 10 And triangle10_2.Top - ctrl.Top >= -10 And triangle10_2.Left - (ctrl.Left + 30) <= 10 And triangle10_2.Left - (ctrl.Left + 30) >= -10 Then

                            ' Code 4 is accepted on every side. Otherwise a neighbour's right side
                            ' must be 1, its left side 3 and its bottom side 2 for a match.
                            If couleur = 1 Or couleur = 4 Then
                                chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                chiffrage()
                                chiffre2d = chiffred
                                triangle10_2.Top = ctrl.Top
                                triangle10_2.Left = ctrl.Left + 30
                                ' Disabling the tile marks it as placed, because the scans only
                                ' count disabled controls as board tiles. The rejection paths in
                                ' the next passes set Enabled back to True so a bounced tile can
                                ' be dragged again.
                                triangle10_2.Enabled = False
                                ' trg1 records the right-side snap. The neighbour passes and the
                                ' exercise window of this branch run only when it is 1, and it
                                ' also keeps the left and below branches from running.
                                trg1 = 1
                            Else
                                ' Every rejection sends the tile home to the position of
                                ' triangle10_1.
                                triangle10_2.Top = triangle10_1.Top
                                triangle10_2.Left = triangle10_1.Left
                                ' A neighbour within reach but with the wrong colour ends the
                                ' whole drop here, so the left and below placements further down
                                ' are never tried for this release.
                                Exit Sub


                            End If
                        End If

                    End If
                Next ctrl

            Next b
        Next a



        If trg1 = 1 Then
            For c = 1 To 61 ' recherche d'autres chiffres alentours
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d ' Different du precedent
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 AndAlso ctrl2.Enabled = False Then


                            couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" 'je numérote la couleur du triangle adjacent sur la gauche


                            ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                            ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                            couleur_triangle()
                            ' After the snap the positions are exact, so the later neighbour tests
                            ' use equality instead of a tolerance, and a neighbour one pixel off
                            ' is not paired.
                            If triangle10_2.Left + 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd1 = 1

                                Else
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    ' The snap above disabled the tile, so it is re-enabled before
                                    ' going home. Without this, later scans would treat it as a
                                    ' placed tile.
                                    triangle10_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next d
            Next c
        End If

        If trg1 = 1 Then
            For f = 1 To 61 ' recherche d'autres chiffres alentours
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g ' Different du precedent
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 AndAlso ctrl3.Enabled = False Then

                            couleur1 = "coul" + Mid(triangle3, 9, 12) + "b" 'je numérote la couleur du triangle adjacent

                            ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                            ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                            couleur_triangle()
                            ' The upper neighbour sits exactly 53 px higher at the same Left, the
                            ' same vertical step used by the below placement. For example, a tile
                            ' at Top 200 pairs with a tile at Top 147.
                            If triangle10_2.Top - 53 = ctrl3.Top And triangle10_2.Left = ctrl3.Left Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                    chiffrage()
                                    chiffre4b = chiffreb
                                    trh1 = 1

                                Else
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    triangle10_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next g
            Next f
        End If

        ' This occupancy pass runs whether or not anything snapped. An Exit Sub here skips every
        ' later placement attempt and the counter, so the tile goes home and no exercise opens.
        For h = 1 To 61 ' recherche d'autres chiffres alentours
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i ' Different du precedent
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 AndAlso ctrl4.Enabled = False Then
                        ' Only the even suffixes 2, 4 and 6 are checked here, and only for
                        ' occupancy: a placed tile at exactly the same Top and Left rejects the
                        ' drop. The name test is needed because triangle10_2 is itself disabled
                        ' once snapped and its name falls in this even scan, so without it the
                        ' tile would always collide with itself.
                        If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                            triangle10_2.Enabled = True
                            triangle10_2.Top = triangle10_1.Top
                            triangle10_2.Left = triangle10_1.Left
                            triangle10_2.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next i
        Next h

        ' A new calculseul window is created and shown for every accepted drop. It is shown first
        ' and filled afterwards, and the texts still appear because the same instance is updated.
        If trg1 = 1 Then 'Si operation se fait à droite sur le triangle10
            'Début relancement calcul.vb

            Dim calculg As New calculseul 'Dans le cas de l'addition..

            calculg.Show()

            ' For subtraction and division, the operand that compares greater is written first, so
            ' the exercise never starts with the smaller value. Addition keeps the neighbour's
            ' value first.
            If operation = 1 Then 'Addition
                calculg.chiffre1.Text = chiffre2d    'Première opération numéro 2
                calculg.chiffre2.Text = chiffre1g      'Datatrash Initial
                calculg.signe1.Text = "+"   '2ème Opération
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then  'Soustraction
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()

                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 * Rnd() + 1 lies
                ' in [1, 3) and Int gives 1 or 2 with equal chance, which picks the multiplication
                ' operand order at random.
                mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                If mul = 1 Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = "x"   '3ème Opération

            ElseIf operation = 4 Then 'Division (x:)

                If chiffre2d > chiffre1g Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = ":"
                '4eme opération possible (division)


            End If

            'Debut de la 2ème opération (qui est dans le calcul de gauche (il y'a donc 2 appels = 2ème droite))
            'Or Dans le cas ou (1er direction = gauche), mon nouveau calcul est donc en 1er (g/d)


            'Début du remplissage du calcul

            If trd1 = 1 Then 'Si il y'a un résultat à droite..

                If operation = 1 Then 'Addition
                    calculg.chiffre3.Text = chiffre3g 'Resultat enfaite (peut jamais être commutatif)
                    calculg.chiffre4.Text = chiffre1d   'Qui est soit celui de la vraie droite, soit un nouveau..
                    calculg.signe2.Text = "+" 'nécéssairement une addition

                ElseIf operation = 2 Then                           'Do Soustraction

                    'calcul de la difference..
                    If chiffre3g > chiffre1d Then 'donc ca veut dire que celui de la vrai droite était le second calul, d'ou sa place en 1
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = "-"
                ElseIf operation = 3 Then                           'Do Multiplication
                    Randomize()

                    mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                    If mul = 1 Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = "x"
                ElseIf operation = 4 Then                           'Do Division
                    If chiffre3g > chiffre1d Then 'donc ca veut dire que celui de la vrai droite était le second calul, d'ou sa place en 1
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = ":"
                End If
            End If
            If trh1 = 1 Then 'Si Il y'a un priorité au dessus
                If operation = 1 Then
                    'Addition
                    calculg.chiffre5.Text = chiffre4b
                    calculg.chiffre6.Text = chiffre1h
                    calculg.signe3.Text = "+"
                    'Soustraction
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    'Multiplication
                    Randomize()

                    mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                    If mul = 1 Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    'Division
                    If chiffre4b > chiffre1h Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = ":"

                End If

            End If

            ' Rows with no neighbour get "/" and a disabled answer box, so only paired rows can be
            ' answered. The total is disabled as well when only the first row exists.
            If trd1 = 0 Then 'Dans le cas ou seulement juste 1 possibilité de 2 directions..
                calculg.chiffre3.Text = "/"
                calculg.chiffre4.Text = "/"
                calculg.resultat2.Text = "/"
                calculg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculg.chiffre5.Text = "/"
                calculg.chiffre6.Text = "/"
                calculg.resultat3.Text = "/"
                calculg.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then 'Dans ce cas, seulement vers la droite/haut..
                calculg.total.Text = "/"
                calculg.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x", for
            ' example "3 x" when nombrechiffre is 3. Rows 2 and 3 get it only when their neighbour
            ' exists.
            If chiffremultiple = 1 Then 'Si c'est toujours le meme chiffre de milieu, enlever les signes de multiplications
                calculg.m1.Text = nombrechiffre & " x"
                calculg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculg.m3.Text = nombrechiffre & " x"
                    calculg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculg.m5.Text = nombrechiffre & " x"
                    calculg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '*****************************************************************************************
        '***                                TRIANGLE 10 FAIT PLUS GRAND                      *****
        '***                                                                                     ***
        '*****************************************************************************************

        If trg1 = 0 Then ' aucune couleur à gauche
            ' This second attempt runs only if the first snapped nowhere. The tile goes 30 px left
            ' of a placed tile whose left side ("g") must be 3 or 4, and gauche is set together
            ' with trg2.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle AndAlso ctrl.Enabled = False AndAlso triangle10_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "g" ' je numérote la couleur du triangle adjacent sur la gauche


                            ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                            ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                            couleur_triangle()
                            ' This uses the same ±10 px window, centred on ctrl.Left - 30. With
                            ' ctrl at Left 100, the drop Left must be between 60 and 80.
                            If triangle10_2.Top - ctrl.Top <= 10 And triangle10_2.Top - ctrl.Top >= -10 And triangle10_2.Left - (ctrl.Left - 30) <= 10 And triangle10_2.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle10_2.Top = ctrl.Top
                                    triangle10_2.Left = ctrl.Left - 30
                                    triangle10_2.Enabled = False
                                    trg2 = 1
                                    gauche = 1
                                Else
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl

                Next b
            Next a
            If trg2 = 1 Then 'Si une couleur existe a gauche , calculer aussi a droite

                For c = 1 To 61 ' recherche d'autres chiffres alentours
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d ' Different du precedent
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 AndAlso ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'je numérote la couleur du triangle adjacent

                                ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                                ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                                couleur_triangle()
                                ' In this branch the second row holds the neighbour 30 px to the
                                ' left. Its right side ("d") must be 1 or 4, and it is paired with
                                ' chiffre1g.
                                If triangle10_2.Left - 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1



                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        Next
                    Next d
                Next c
            End If

            If trg2 = 1 Then
                For f = 1 To 61 ' recherche d'autres chiffres alentours
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g ' Different du precedent
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 AndAlso ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b" 'je numérote la couleur du triangle adjacent

                                ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                                ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                                couleur_triangle()
                                If triangle10_2.Top - 53 = ctrl3.Top And triangle10_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1

                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        Next
                    Next g
                Next f
            End If

            For h = 1 To 61 ' recherche d'autres chiffres alentours
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i ' Different du precedent
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 AndAlso ctrl4.Enabled = False Then
                            If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                                triangle10_2.Enabled = True
                                triangle10_2.Top = triangle10_1.Top
                                triangle10_2.Left = triangle10_1.Left
                                triangle10_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next i
            Next h
            If trg2 = 1 Then '******************Debut calcul couleur gauche
                '   Debut calcul.vb
                Dim calculd As New calculseul 'Declaration nouveau calcul.

                calculd.Show()

                If operation = 1 Then 'Addition
                    calculd.chiffre1.Text = chiffre2g   'Valeur Inital
                    calculd.chiffre2.Text = chiffre1d   'Résultat
                    calculd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then 'Soustraction
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'Multiplication
                    Randomize()

                    mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                    If mul = 1 Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    'Division (x:)
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = ":"

                End If


                If trd2 = 1 Then
                    If operation = 1 Then    'Addition
                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"


                    ElseIf operation = 2 Then                              'Soustraction
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        'Multiplication
                        Randomize()

                        mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                        If mul = 1 Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        'Division (x:)
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then    'Addition
                        calculd.chiffre5.Text = chiffre4b
                        calculd.chiffre6.Text = chiffre1h
                        calculd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        'Soustraction
                        If chiffre4b > chiffre1h Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'Multiplication
                        Randomize()

                        mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                        If mul = 1 Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        'Division (x:)
                        If chiffre4b > chiffre1h Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = ":"


                    End If
                End If
                If trd2 = 0 Then 'Dans le cas ou seulement une direction..
                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then 'Dans ce cas, seulement vers la droite/haut..
                    calculd.total.Text = "/"
                    calculd.total.Enabled = False
                End If
                '************************************************************************************************************
                'Si c'est toujours le meme chiffre de milieu, enlever les signes de multiplication*(**(*(*(*
                '************************************************************************************************************
                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If


        ' This third attempt runs only when neither side placement snapped. The tile goes 53 px
        ' below a placed tile whose bottom colour must be 2 or 4, and it is paired with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then ' aucune couleur à gauche (a ,a)
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle AndAlso ctrl.Enabled = False AndAlso triangle10_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "b" ' je numérote la couleur du triangle adjacent


                            ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                            ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                            couleur_triangle()
                            ' The window is centred 53 px below ctrl. With ctrl at Top 100, the
                            ' drop Top must be 143..163 and Left within 10 px of ctrl.Left.
                            If triangle10_2.Top - ctrl.Top - 53 <= 10 And triangle10_2.Top - ctrl.Top - 53 >= -10 And triangle10_2.Left - ctrl.Left <= 10 And triangle10_2.Left - ctrl.Left >= -10 Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    triangle10_2.Top = ctrl.Top + 53
                                    triangle10_2.Left = ctrl.Left
                                    triangle10_2.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl

                Next b
            Next a
            If trg3 = 1 Then

                For c = 1 To 61 ' recherche d'autres chiffres alentours
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d ' Different du precedent
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 AndAlso ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'je numérote la couleur du triangle adjacent


                                ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                                ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                                couleur_triangle()
                                ' This is the neighbour 30 px to the left, checked on its right
                                ' side and paired with chiffre1g in row 2.
                                If triangle10_2.Left - 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1


                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' In this branch the third row holds the neighbour 30 px to the right, not one above.
            ' trh3 and chiffre4g carry that right neighbour's left side, which must be 3 or 4, and
            ' it is paired with chiffre1d below.
            If trg3 = 1 Then
                For f = 1 To 61 ' recherche d'autres chiffres alentours
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g ' Different du precedent
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 AndAlso ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" 'je numérote la couleur du triangle adjacent sur la gauche

                                ' Avec la fonction Mid, je récupère seulement le numéro d'ordre du triangle 10
                                ' PUIS je le stocke dans la variable couleur 1 avant de le passer dans la fonction couleur pour obtenir une couleur
                                couleur_triangle()
                                If triangle10_2.Left + 30 = ctrl3.Left And triangle10_2.Top = ctrl3.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1
                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        Next
                    Next g
                Next f
            End If

            For h = 1 To 61 ' recherche d'autres chiffres alentours
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i ' Different du precedent
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 AndAlso ctrl4.Enabled = False Then
                            If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                                triangle10_2.Enabled = True
                                triangle10_2.Top = triangle10_1.Top
                                triangle10_2.Left = triangle10_1.Left
                                triangle10_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next i
            Next h
            If trg3 = 1 Then


                'Debut calcul.vb

                Dim calculhaut As New calculseul 'Dans le cas de l'addition..

                calculhaut.Show()

                If operation = 1 Then 'Addition
                    calculhaut.chiffre1.Text = chiffre2b
                    calculhaut.chiffre2.Text = chiffre1h
                    calculhaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then  'Soustraction
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = "-"
                ElseIf operation = 3 Then

                    'Multiplication
                    Randomize()

                    mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                    If mul = 1 Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = "x"

                ElseIf operation = 4 Then
                    'Division (x:)

                    If chiffre2b > chiffre1h Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        'Addition
                        calculhaut.chiffre3.Text = chiffre3d
                        calculhaut.chiffre4.Text = chiffre1g
                        calculhaut.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        'Soustraction
                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        'Multiplication
                        Randomize()

                        mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                        If mul = 1 Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "x"
                    ElseIf operation = 4 Then 'Division (x:)
                        'Division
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        'Addition
                        calculhaut.chiffre5.Text = chiffre4g
                        calculhaut.chiffre6.Text = chiffre1d
                        calculhaut.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        'Soustraction
                        If chiffre4g > chiffre1d Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'Multiplication
                        Randomize()

                        mul = Int(2 * Rnd() + 1) ' Attribution d'un nombre 1

                        If mul = 1 Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        'Division (x:)
                        'Division
                        If chiffre4g > chiffre1d Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = ":"

                    End If

                End If

                If trd3 = 0 Then 'Dans le cas ou seulement une direction..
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
                If trd3 = 0 And trh3 = 0 Then 'Dans ce cas, seulement vers la droite/haut..
                    calculhaut.total.Text = "/"
                    calculhaut.total.Enabled = False
                End If


                ' ********************************************************************************************************
                '    Triangle  Si c'est toujours le meme chiffre de milieu, enlever les signes de multiplications
                ' ********************************************************************************************************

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

        ' No branch snapped, so the tile goes back to the position of triangle10_1 and nothing is
        ' counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'Ca veut dire que le triangle n'a pas bougé (par erreur..)

            triangle10_2.Top = triangle10_1.Top
            triangle10_2.Left = triangle10_1.Left


        End If
        ' This line is reached only when no rejection path exited. The counter grows once per
        ' accepted tile, after its exercise window is open.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
