Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of the multicolour piece triangle34_6, whose edge numbers are 8 on the
    ''' left, 2 on the right and 3 on top. It tries three anchors in a fixed order: right of a
    ''' placed numbered triangle, then left of one, then below one. The first anchor that snaps
    ''' decides which block fills the exercise window. A wrong colour on any touching edge sends the
    ''' piece back and leaves the handler before the counter moves.
    ''' </summary>
    Private Sub triangle34_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_6.MouseUpEvent
        ' Button 2 is the right button. It only swaps which piece is visible and exits, so the
        ' placement search below does not run for the now hidden triangle34_6.
        If e.button = 2 Then
            triangle34_6.Visible = False
            triangle34_1.Visible = True
            triangle34_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a right release leaves it as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are class fields, not locals, so they must be cleared on every release. A
        ' value left from an earlier drop would skip the right-of search, push this drop into
        ' another block, or fill rows that this drop never matched. In each block trg marks the
        ' anchor pair, trd the row 2 pair and trh the row 3 pair.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own numbers: chiffre1g on its left edge, chiffre1d on its right
        ' edge, chiffre1h on its top edge. Each edge pairs with the facing edge of a neighbour:
        ' left with a d value, right with a g value, top with a b value.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 3


        'effacement des triangles avec le feutre
        For a = 1 To 61 'recherche verticale

            For b = 1 To 5 Step 2 'recherche horizontale 

                ' Only odd column suffixes 1, 3 and 5 are scanned. triangle34_6 has suffix 6, so
                ' these searches never compare it with itself.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps the
                    ' row_column suffix, so triangle12_3 gives the key coul12_3d; 12 is only an
                    ' upper bound on the length. Only disabled triangles count as placed. The drop
                    ' must also be higher than socle1.Top minus one triangle height, so a drop on
                    ' the socle fails every test and the piece is sent home at the end.
                    If ctrl.Name = triangle Then
                        'si il cache le triangle en gris et dessous un nombre
                        If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then

                            'recherche de sa couleur
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'le d =1 correspond à droite,est un code pour définir la position du triangle multicolore d'origine

                            'sub couleur_tirangle()
                            couleur_triangle()

                            'si il se trouve au dessous du triangle déjà sur la ligne compteur
                            If triangle34_6.Top - ctrl.Top <= 10 And triangle34_6.Top - ctrl.Top >= -10 And triangle34_6.Left - (ctrl.Left + 30) <= 10 And triangle34_6.Left - (ctrl.Left + 30) >= -10 Then

                                'si il est de la bonne couleur 
                                If couleur = 1 Or couleur = 4 Then

                                    'sub chiffrage()
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The lookup key goes in through chiffre and the value comes
                                    ' back through shared fields. The copy into chiffre2d must
                                    ' therefore happen before the next lookup reuses them.
                                    chiffrage()

                                    'récupération du chiffre
                                    chiffre2d = chiffred

                                    'le triangle vient se positionner
                                    triangle34_6.Top = ctrl.Top
                                    ' Snap: a drop within 10 pixels either way of the slot 30
                                    ' pixels right of ctrl lands exactly on that slot. For
                                    ' example, with ctrl.Left 200, a drop at Left 237 snaps to
                                    ' 230. The exact-position tests of the later passes rely on
                                    ' this snap, and disabling the piece marks it as placed.
                                    triangle34_6.Left = ctrl.Left + 30
                                    triangle34_6.Enabled = False

                                    'au moins un triangle a été trouvé
                                    trg1 = 1
                                Else

                                    'il retourne la ou il a été pris
                                    triangle34_6.Top = triangle34_1.Top
                                    ' A wrong colour on the anchor edge sends the piece back to
                                    ' the spot of triangle34_1 and ends the handler at once, even
                                    ' if a later triangle in scan order would have matched. No
                                    ' window opens and the counter is unchanged.
                                    triangle34_6.Left = triangle34_1.Left

                                    Exit Sub

                                End If


                            End If


                        End If

                    End If

                Next

            Next

        Next

        ' Second pass: after the snap, positions are compared exactly, with no 10-pixel margin. A
        ' disabled triangle exactly 30 pixels to the right touches the piece's right edge. Its g
        ' edge must be colour 2 or 4, and its value pairs with chiffre1d in row 2.
        If trg1 = 1 Then
            For c = 1 To 61 'recherche verticale

                For d = 1 To 5 Step 2 'recherche horizontale 

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            'si il se trouve masqué par un nombre alors on récupère son nombre:

                            If ctrl2.Enabled = False Then

                                'est sa couleur
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'le g =2 correspond à gauche,est un code pour définir la position du triangle multicolore d'origine

                                'sub couleur_tirangle()
                                couleur_triangle()

                                'si il a bien placé à droite 
                                If triangle34_6.Left + 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then

                                    'si il est de la bonne couleur 
                                    If couleur = 2 Or couleur = 4 Then
                                        'sub chiffrage()
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        'récupération du chiffre
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        'il retourne la ou il a été pris
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        ' Any mismatching touching edge cancels the whole
                                        ' placement, even when the anchor edge matched. The piece
                                        ' goes back, is enabled again, and nothing is counted.
                                        triangle34_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If


        'idem pour celui placé au dessus

        If trg1 = 1 Then
            ' Third pass: a triangle exactly 53 pixels higher at the same Left touches the piece's
            ' top edge. Its b edge must be colour 3 or 4, and its value pairs with chiffre1h in
            ' row 3.
            For f = 1 To 61 'recherche verticale

                For g = 1 To 5 Step 2 'recherche horizontale 

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            'si il se trouve masqué par un nombre alors on récupère son nombre:

                            If ctrl3.Enabled = False Then


                                'est sa couleur
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                'sub couleur_tirangle()
                                couleur_triangle()

                                'si il vient se placer juste au dessus
                                If triangle34_6.Top - 53 = ctrl3.Top And triangle34_6.Left = ctrl3.Left Then

                                    'si il est de la bonne couleur 
                                    If couleur = 3 Or couleur = 4 Then

                                        'sub chiffrage()
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        'récupération du chiffre
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                        'ici pasbesoin de rappeler le triangle 34_6 car déjà à sa place avec ses valeur au repos

                                    Else

                                        'il retourne la ou il a été pris
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        triangle34_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
        End If

        'remet les triangles de couleurs (non utilisés) dans leur position initiale même en cas de couple non respecté
        For h = 1 To 61

            ' Even columns 2, 4 and 6 hold the multicolour pieces. If the snap put this piece
            ' exactly on top of another placed one, the drop is undone. The name test keeps the
            ' piece from rejecting itself, because after the snap it sits disabled at its own
            ' position.
            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        'si il se trouve masqué par un nombre alors on récupère son nombre:

                        If ctrl4.Enabled = False Then

                            'si il est en surimpression dans la ligne des triangles multicolores
                            If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle34_6" Then

                                'il doit être dans son caché initial
                                triangle34_6.Enabled = True

                                triangle34_6.Top = triangle34_1.Top
                                triangle34_6.Left = triangle34_1.Left

                                triangle34_6.Enabled = True

                                ' This return comes after the neighbour values were read but
                                ' before any window or counter update. An overlapping drop
                                ' therefore changes only the shared chiffre fields.
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next


        ' Each accepted drop opens its own calculseul window. Row 1 always holds the anchor pair.
        ' Rows 2 and 3 hold the other pairs only when those neighbours were found.
        If trg1 = 1 Then
            'affichage des calculs
            Dim opération1 As New calculseul

            opération1.Show()

            ' operation selects the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value sets none of the row 1 texts.
            If operation = 1 Then

                opération1.chiffre1.Text = chiffre2d  'chiffre à gauche-chiffre à gauche
                opération1.chiffre2.Text = chiffre1g
                opération1.signe1.Text = "+"
            ElseIf operation = 2 Then


                ' For subtraction and division the larger number goes first, so 8 and 5 show as 8
                ' - 5 and never as 5 - 8. On equal values the Else branch runs, and both orders
                ' show the same numbers.
                If chiffre2d > chiffre1g Then
                    opération1.chiffre1.Text = chiffre2d  'chiffre à gauche-chiffre à gauche
                    opération1.chiffre2.Text = chiffre1g
                Else
                    opération1.chiffre1.Text = chiffre1g
                    opération1.chiffre2.Text = chiffre2d  'chiffre à gauche-chiffre à gauche
                End If

                opération1.signe1.Text = "-"
            ElseIf operation = 3 Then

                'inversion du 8 et du 2
                Randomize()

                'génération d'un étage au hasard
                mul = Int((2 * Rnd()) + 1)

                ' Int(2 * Rnd() + 1) is 1 or 2, because Rnd returns at least 0 and less than 1;
                ' Rnd 0.73 gives Int(2.46) = 2. The product does not depend on the order, so the
                ' coin flip only varies which factor is shown first.
                If mul = 1 Then
                    opération1.chiffre1.Text = chiffre2d  'chiffre à gauche-chiffre à gauche
                    opération1.chiffre2.Text = chiffre1g
                Else
                    opération1.chiffre1.Text = chiffre1g
                    opération1.chiffre2.Text = chiffre2d  'chiffre à gauche-chiffre à gauche
                End If

                opération1.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    opération1.chiffre1.Text = chiffre2d  'chiffre à gauche-chiffre à gauche
                    opération1.chiffre2.Text = chiffre1g
                Else
                    opération1.chiffre1.Text = chiffre1g
                    opération1.chiffre2.Text = chiffre2d  'chiffre à gauche-chiffre à gauche
                End If

                opération1.signe1.Text = ":"
            End If

            ' trd1 and trh1 are 1 only if their neighbour pass matched, so rows 2 and 3 are filled
            ' only for real neighbours. The blocks further down mark the rows left empty.
            If trd1 = 1 Then
                If operation = 1 Then
                    opération1.chiffre3.Text = chiffre3g
                    opération1.chiffre4.Text = chiffre1d
                    opération1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        'chiffre à gauche-chiffre à gauche
                        opération1.chiffre3.Text = chiffre3g
                        opération1.chiffre4.Text = chiffre1d
                    Else
                        opération1.chiffre3.Text = chiffre1d
                        opération1.chiffre4.Text = chiffre3g
                    End If
                    opération1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    'inversion du 8 et du 2
                    Randomize()

                    'génération d'un étage au hasard
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        opération1.chiffre3.Text = chiffre3g
                        opération1.chiffre4.Text = chiffre1d
                    Else
                        opération1.chiffre3.Text = chiffre1d
                        opération1.chiffre4.Text = chiffre3g
                    End If

                    opération1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        opération1.chiffre3.Text = chiffre3g
                        opération1.chiffre4.Text = chiffre1d
                    Else
                        opération1.chiffre3.Text = chiffre1d
                        opération1.chiffre4.Text = chiffre3g
                    End If
                    opération1.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then
                If operation = 1 Then
                    opération1.chiffre5.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                    opération1.chiffre6.Text = chiffre1h
                    opération1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        opération1.chiffre5.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                        opération1.chiffre6.Text = chiffre1h
                    Else
                        opération1.chiffre5.Text = chiffre1h
                        opération1.chiffre6.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                    End If
                    opération1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    'inversion du 8 et du 2
                    Randomize()

                    'génération d'un étage au hasard
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        opération1.chiffre5.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                        opération1.chiffre6.Text = chiffre1h
                    Else
                        opération1.chiffre5.Text = chiffre1h
                        opération1.chiffre6.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                    End If

                    opération1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        opération1.chiffre5.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                        opération1.chiffre6.Text = chiffre1h
                    Else
                        opération1.chiffre5.Text = chiffre1h
                        opération1.chiffre6.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                    End If
                    opération1.signe3.Text = ":"
                End If
            End If

            ' An unused row gets "/" in every box, and its answer box is disabled so nothing can
            ' be typed there.
            If trd1 = 0 Then
                opération1.chiffre3.Text = "/"
                opération1.chiffre4.Text = "/"
                opération1.resultat2.Text = "/"
                opération1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                opération1.chiffre5.Text = "/"
                opération1.chiffre6.Text = "/"
                opération1.resultat3.Text = "/"
                opération1.resultat3.Enabled = False
            End If

            ' When only row 1 is in use, the total box is closed as well.
            If trd1 = 0 And trh1 = 0 Then
                opération1.total.Text = "/"
                opération1.total.Enabled = False
            End If

            'pour le tableau de multiplication
            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, each used row gets the label prefix nombrechiffre
                ' followed by " x". Rows 2 and 3 get it only when their pairs exist, matching the
                ' "/" rows above.
                opération1.m1.Text = nombrechiffre & " x"

                opération1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    opération1.m3.Text = nombrechiffre & " x"

                    opération1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    opération1.m5.Text = nombrechiffre & " x"

                    opération1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If
        'si on a pas trouvé le partenaire à gauche , l'appel des couples d'opérations à droite
        If trg1 = 0 Then

            'effacement des triangles avec le feutre
            For a = 1 To 61 'recherche verticale

                ' Left-of anchor: this runs only when the right-of search found nothing. The slot
                ' is 30 pixels left of ctrl, with the same 10-pixel margin. The piece's right edge
                ' (chiffre1d) meets ctrl's g edge, which must be colour 2 or 4.
                For b = 1 To 5 Step 2 'recherche horizontale 

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            'si il cache le triangle en gris et dessous un nombre
                            If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then

                                'recherche de sa couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'le g =2 correspond à gauche,est un code pour définir la position du triangle multicolore d'origine

                                'sub couleur_tirangle()
                                couleur_triangle()

                                'si il se trouve au dessous du triangle déjà sur la ligne compteur
                                If triangle34_6.Top - ctrl.Top <= 10 And triangle34_6.Top - ctrl.Top >= -10 And triangle34_6.Left - (ctrl.Left - 30) <= 10 And triangle34_6.Left - (ctrl.Left - 30) >= -10 Then

                                    'si il est de la bonne couleur 
                                    If couleur = 2 Or couleur = 4 Then

                                        'sub chiffrage()
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        'récupération du chiffre
                                        chiffre2g = chiffreg

                                        'le triangle vient se positionner
                                        triangle34_6.Top = ctrl.Top
                                        triangle34_6.Left = ctrl.Left - 30
                                        triangle34_6.Enabled = False

                                        'au moins un triangle a été trouvé
                                        trg2 = 1
                                        ' gauche is set only for this left-of anchor, and this
                                        ' handler never clears it.
                                        gauche = 1
                                    Else

                                        'il retourne la ou il a été pris
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left

                                        ' As in the right-of search, a wrong colour on the anchor
                                        ' edge ends the handler with the piece sent home and
                                        ' nothing counted.
                                        Exit Sub

                                    End If


                                End If


                            End If

                        End If

                    Next

                Next

            Next


            If trg2 = 1 Then
                ' Here the row 2 neighbour sits exactly 30 pixels left of the snapped piece. Its d
                ' edge (colour 1 or 4) faces the piece's left value chiffre1g.
                For c = 1 To 61 'recherche verticale

                    For d = 1 To 5 Step 2 'recherche horizontale 

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                'si il se trouve masqué par un nombre alors on récupère son nombre:

                                If ctrl2.Enabled = False Then

                                    'est sa couleur
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'le d =1 correspond à droite,est un code pour définir la position du triangle multicolore d'origine

                                    'sub couleur_tirangle()
                                    couleur_triangle()

                                    'si il a bien placé à gauche 
                                    If triangle34_6.Left - 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then

                                        'si il est de la bonne couleur 
                                        If couleur = 1 Or couleur = 4 Then
                                            'sub chiffrage()
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            'récupération du chiffre
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            'il retourne la ou il a été pris
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left

                                            triangle34_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            'idem pour celui placé au dessus

            If trg2 = 1 Then
                ' The top neighbour is handled as in the right-of block and shares chiffre4b,
                ' which is safe because only one block fills a window per drop.
                For f = 1 To 61 'recherche verticale

                    For g = 1 To 5 Step 2 'recherche horizontale 

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                'si il se trouve masqué par un nombre alors on récupère son nombre:

                                If ctrl3.Enabled = False Then


                                    'est sa couleur
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    'si il vient se placer juste au dessus
                                    If triangle34_6.Top - 53 = ctrl3.Top And triangle34_6.Left = ctrl3.Left Then

                                        'si il est de la bonne couleur 
                                        If couleur = 3 Or couleur = 4 Then

                                            'sub chiffrage()
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            'récupération du chiffre
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                            'ici pasbesoin de rappeler le triangle 34_6 car déjà à sa place avec ses valeur au repos

                                        Else

                                            'il retourne la ou il a été pris
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            'remet les triangles de couleurs (non utilisés) dans leur position initiale même en cas de couple non respecté
            For h = 1 To 61

                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            'si il se trouve masqué par un nombre alors on récupère son nombre:

                            If ctrl4.Enabled = False Then


                                'si il est en surimpression dans la ligne des triangles multicolores
                                If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle34_6" Then


                                    triangle34_6.Enabled = True

                                    'il doit être dans son caché initial

                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left

                                    triangle34_6.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row 1 here pairs the anchor's g value chiffre2g with the piece's right value
            ' chiffre1d. Rows 2 and 3 follow the same rules as the first window.
            If trg2 = 1 Then
                'affichage des calculs
                Dim opération2 As New calculseul

                opération2.Show()

                If operation = 1 Then

                    opération2.chiffre1.Text = chiffre2g  'chiffre à gauche-chiffre à gauche
                    opération2.chiffre2.Text = chiffre1d
                    opération2.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2g > chiffre1d Then
                        opération2.chiffre1.Text = chiffre2g  'chiffre à gauche-chiffre à gauche
                        opération2.chiffre2.Text = chiffre1d
                    Else
                        opération2.chiffre1.Text = chiffre1d
                        opération2.chiffre2.Text = chiffre2g  'chiffre à gauche-chiffre à gauche
                    End If

                    opération2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    'inversion du 8 et du 2
                    Randomize()

                    'génération d'un étage au hasard
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        opération2.chiffre1.Text = chiffre2g  'chiffre à gauche-chiffre à gauche
                        opération2.chiffre2.Text = chiffre1d
                    Else
                        opération2.chiffre1.Text = chiffre1d
                        opération2.chiffre2.Text = chiffre2g  'chiffre à gauche-chiffre à gauche
                    End If

                    opération2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        opération2.chiffre1.Text = chiffre2g  'chiffre à gauche-chiffre à gauche
                        opération2.chiffre2.Text = chiffre1d
                    Else
                        opération2.chiffre1.Text = chiffre1d
                        opération2.chiffre2.Text = chiffre2g  'chiffre à gauche-chiffre à gauche
                    End If

                    opération2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        opération2.chiffre3.Text = chiffre3d
                        opération2.chiffre4.Text = chiffre1g
                        opération2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            'chiffre à gauche-chiffre à gauche
                            opération2.chiffre3.Text = chiffre3d
                            opération2.chiffre4.Text = chiffre1g
                        Else
                            opération2.chiffre3.Text = chiffre1g
                            opération2.chiffre4.Text = chiffre3d
                        End If
                        opération2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'inversion du 8 et du 2
                        Randomize()

                        'génération d'un étage au hasard
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then
                            opération2.chiffre3.Text = chiffre3d
                            opération2.chiffre4.Text = chiffre1g
                        Else
                            opération2.chiffre3.Text = chiffre1g
                            opération2.chiffre4.Text = chiffre3d
                        End If

                        opération2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            opération2.chiffre3.Text = chiffre3d
                            opération2.chiffre4.Text = chiffre1g
                        Else
                            opération2.chiffre3.Text = chiffre1g
                            opération2.chiffre4.Text = chiffre3d
                        End If
                        opération2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        opération2.chiffre5.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                        opération2.chiffre6.Text = chiffre1h
                        opération2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            opération2.chiffre5.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                            opération2.chiffre6.Text = chiffre1h
                        Else
                            opération2.chiffre5.Text = chiffre1h
                            opération2.chiffre6.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                        End If
                        opération2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'inversion du 8 et du 2
                        Randomize()

                        'génération d'un étage au hasard
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then
                            opération2.chiffre5.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                            opération2.chiffre6.Text = chiffre1h
                        Else
                            opération2.chiffre5.Text = chiffre1h
                            opération2.chiffre6.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                        End If

                        opération2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            opération2.chiffre5.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                            opération2.chiffre6.Text = chiffre1h
                        Else
                            opération2.chiffre5.Text = chiffre1h
                            opération2.chiffre6.Text = chiffre4b  'chiffre à gauche-chiffre à gauche
                        End If
                        opération2.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    opération2.chiffre3.Text = "/"
                    opération2.chiffre4.Text = "/"
                    opération2.resultat2.Text = "/"
                    opération2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    opération2.chiffre5.Text = "/"
                    opération2.chiffre6.Text = "/"
                    opération2.resultat3.Text = "/"
                    opération2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    opération2.total.Text = "/"
                    opération2.total.Enabled = False
                End If

                'pour le tableau de multiplication
                If chiffremultiple = 1 Then

                    opération2.m1.Text = nombrechiffre & " x"

                    opération2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        opération2.m3.Text = nombrechiffre & " x"

                        opération2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        opération2.m5.Text = nombrechiffre & " x"

                        opération2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        'ne jamais les 2 à la fois mieux vaut choisir
        If trg1 = 0 And trg2 = 0 Then

            'effacement des triangles avec le feutre
            For a = 1 To 61 'recherche verticale

                ' Below anchor: this runs only when both side searches failed. The slot is 53
                ' pixels under ctrl at the same Left, within 10 pixels either way; with ctrl.Top
                ' 100, a drop Top from 143 to 163 is accepted. ctrl's b edge (colour 3 or 4) meets
                ' the piece's top value chiffre1h.
                For b = 1 To 5 Step 2 'recherche horizontale 

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            'si il cache le triangle en gris et dessous un nombre
                            If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then

                                'recherche de sa couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                'sub couleur_tirangle()
                                couleur_triangle()

                                'si il se trouve au dessous du triangle déjà sur la ligne compteur
                                If triangle34_6.Top - ctrl.Top - 53 <= 10 And triangle34_6.Top - ctrl.Top - 53 >= -10 And triangle34_6.Left - ctrl.Left <= 10 And triangle34_6.Left - ctrl.Left >= -10 Then

                                    'si il est de la bonne couleur 
                                    If couleur = 3 Or couleur = 4 Then

                                        'sub chiffrage()
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        'récupération du chiffre
                                        chiffre2b = chiffreb

                                        'le triangle vient se positionner
                                        triangle34_6.Top = ctrl.Top + 53
                                        ' Snaps under ctrl, one 53-pixel row lower, so the side
                                        ' passes below can test exact positions.
                                        triangle34_6.Left = ctrl.Left
                                        triangle34_6.Enabled = False

                                        trg3 = 1
                                    Else

                                        'il retourne la ou il a été pris
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left

                                        Exit Sub

                                    End If


                                End If


                            End If

                        End If

                    Next

                Next

            Next

            If trg3 = 1 Then
                ' The row 2 neighbour sits exactly 30 pixels to the left. Its d edge (colour 1 or
                ' 4) faces the piece's left value chiffre1g.
                For c = 1 To 61 'recherche verticale

                    For d = 1 To 5 Step 2 'recherche horizontale 

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                'si il se trouve masqué par un nombre alors on récupère son nombre:

                                If ctrl2.Enabled = False Then

                                    'est sa couleur
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'le d =1 correspond à droite,est un code pour définir la position du triangle multicolore d'origine

                                    'sub couleur_tirangle()
                                    couleur_triangle()

                                    'si il a bien placé à gauche 
                                    If triangle34_6.Left - 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then

                                        'si il est de la bonne couleur 
                                        If couleur = 1 Or couleur = 4 Then
                                            'sub chiffrage()
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            'récupération du chiffre
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            'il retourne la ou il a été pris
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left

                                            triangle34_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            'idem pour celui placé à droite

            If trg3 = 1 Then
                ' The top edge is already taken by the anchor, so in this block row 3 holds the
                ' right-side pair. A triangle exactly 30 pixels to the right offers its g edge
                ' (colour 2 or 4) against chiffre1d.
                For f = 1 To 61 'recherche verticale

                    For g = 1 To 5 Step 2 'recherche horizontale 

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                'si il se trouve masqué par un nombre alors on récupère son nombre:

                                If ctrl3.Enabled = False Then


                                    'est sa couleur
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    'si il a bien placé à droite
                                    If triangle34_6.Left + 30 = ctrl3.Left And triangle34_6.Top = ctrl3.Top Then

                                        'si il est de la bonne couleur 
                                        If couleur = 2 Or couleur = 4 Then

                                            'sub chiffrage()
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            'récupération du chiffre
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                            'ici pasbesoin de rappeler le triangle 34_6 car déjà à sa place avec ses valeur au repos

                                        Else

                                            'il retourne la ou il a été pris
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            'remet les triangles de couleurs (non utilisés) dans leur position initiale même en cas de couple non respecté
            For h = 1 To 61

                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            'si il se trouve masqué par un nombre alors on récupère son nombre:

                            If ctrl4.Enabled = False Then


                                'si il est en surimpression dans la ligne des triangles multicolores
                                If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle34_6" Then


                                    'il doit être dans son caché initial
                                    triangle34_6.Enabled = True

                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left

                                    triangle34_6.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row 1 pairs the anchor's b value chiffre2b with the piece's top value chiffre1h; row
            ' 2 is the left pair and row 3 the right pair.
            If trg3 = 1 Then
                'affichage des calculs
                Dim opération3 As New calculseul

                opération3.Show()

                If operation = 1 Then

                    opération3.chiffre1.Text = chiffre2b  'chiffre à gauche-chiffre à gauche
                    opération3.chiffre2.Text = chiffre1h
                    opération3.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2b > chiffre1h Then
                        opération3.chiffre1.Text = chiffre2b  'chiffre à gauche-chiffre à gauche
                        opération3.chiffre2.Text = chiffre1h
                    Else
                        opération3.chiffre1.Text = chiffre1h
                        opération3.chiffre2.Text = chiffre2b  'chiffre à gauche-chiffre à gauche
                    End If

                    opération3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    'inversion du 8 et du 2
                    Randomize()

                    'génération d'un étage au hasard
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        opération3.chiffre1.Text = chiffre2b  'chiffre à gauche-chiffre à gauche
                        opération3.chiffre2.Text = chiffre1h
                    Else
                        opération3.chiffre1.Text = chiffre1h
                        opération3.chiffre2.Text = chiffre2b  'chiffre à gauche-chiffre à gauche
                    End If

                    opération3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        opération3.chiffre1.Text = chiffre2b  'chiffre à gauche-chiffre à gauche
                        opération3.chiffre2.Text = chiffre1h
                    Else
                        opération3.chiffre1.Text = chiffre1h
                        opération3.chiffre2.Text = chiffre2b  'chiffre à gauche-chiffre à gauche
                    End If

                    opération3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        opération3.chiffre3.Text = chiffre3d
                        opération3.chiffre4.Text = chiffre1g
                        opération3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            'chiffre à gauche-chiffre à gauche
                            opération3.chiffre3.Text = chiffre3d
                            opération3.chiffre4.Text = chiffre1g
                        Else
                            opération3.chiffre3.Text = chiffre1g
                            opération3.chiffre4.Text = chiffre3d
                        End If
                        opération3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'inversion du 8 et du 2
                        Randomize()

                        'génération d'un étage au hasard
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then
                            opération3.chiffre3.Text = chiffre3d
                            opération3.chiffre4.Text = chiffre1g
                        Else
                            opération3.chiffre3.Text = chiffre1g
                            opération3.chiffre4.Text = chiffre3d
                        End If

                        opération3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            opération3.chiffre3.Text = chiffre3d
                            opération3.chiffre4.Text = chiffre1g
                        Else
                            opération3.chiffre3.Text = chiffre1g
                            opération3.chiffre4.Text = chiffre3d
                        End If
                        opération3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        opération3.chiffre5.Text = chiffre4g  'chiffre à gauche-chiffre à gauche
                        opération3.chiffre6.Text = chiffre1d
                        opération3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            opération3.chiffre5.Text = chiffre4g  'chiffre à gauche-chiffre à gauche
                            opération3.chiffre6.Text = chiffre1d
                        Else
                            opération3.chiffre5.Text = chiffre1d
                            opération3.chiffre6.Text = chiffre4g  'chiffre à gauche-chiffre à gauche
                        End If
                        opération3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'inversion du 8 et du 2
                        Randomize()

                        'génération d'un étage au hasard
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then
                            opération3.chiffre5.Text = chiffre4g  'chiffre à gauche-chiffre à gauche
                            opération3.chiffre6.Text = chiffre1d
                        Else
                            opération3.chiffre5.Text = chiffre1d
                            opération3.chiffre6.Text = chiffre4g  'chiffre à gauche-chiffre à gauche
                        End If

                        opération3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            opération3.chiffre5.Text = chiffre4g  'chiffre à gauche-chiffre à gauche
                            opération3.chiffre6.Text = chiffre1d
                        Else
                            opération3.chiffre5.Text = chiffre1d
                            opération3.chiffre6.Text = chiffre4g  'chiffre à gauche-chiffre à gauche
                        End If
                        opération3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    opération3.chiffre3.Text = "/"
                    opération3.chiffre4.Text = "/"
                    opération3.resultat2.Text = "/"
                    opération3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    opération3.chiffre5.Text = "/"
                    opération3.chiffre6.Text = "/"
                    opération3.resultat3.Text = "/"
                    opération3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    opération3.total.Text = "/"
                    opération3.total.Enabled = False
                End If

                'pour le tableau de multiplication
                If chiffremultiple = 1 Then

                    opération3.m1.Text = nombrechiffre & " x"

                    opération3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        opération3.m3.Text = nombrechiffre & " x"

                        opération3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        opération3.m5.Text = nombrechiffre & " x"

                        opération3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' When no block found an anchor, the piece goes home. Enabled is left alone because no
        ' snap happened, so nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_6.Top = triangle34_1.Top
            triangle34_6.Left = triangle34_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' One point per accepted drop, however many pairs it formed. Every rejection returned
            ' earlier, so rejections never reach this line.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
