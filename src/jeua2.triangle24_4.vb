Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region "sourispantoufle24_4"
    ''' <summary>
    ''' Handles release of triangle24_4 after a drag. It makes at most one snap attempt in each of
    ''' three places, in order: on the right side of a placed piece, then on its left side, then
    ''' below it. Each later attempt runs only when the earlier ones found nothing. A completed snap
    ''' opens one calculseul window and raises the counter. A colour mismatch or an overlap sends
    ''' the piece back to triangle24_1's position and leaves the handler without either.
    ''' </summary>
    Private Sub triangle24_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_4.MouseUpEvent

        ' Button 2 swaps this piece for triangle24_5 and brings that one to the front. The handler
        ' then leaves, so no snap checks run for triangle24_4 after a right click.
        If e.button = 2 Then
            triangle24_4.Visible = False 'Si je clique sur le bouton droit de la souris, je rends invisible le triangle que je manipule
            triangle24_5.Visible = True ' Et je rends visible son antagoniste pantoufle. Et je "focalize" l'antagoniste
            triangle24_5.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag. For other buttons _mouseDown keeps its value.
        If e.button = 1 Then
            _mouseDown = False
        End If
        'dès que l'on lâche la souris, je remets à zero les variables enregistrées pendant son déplacement

        trg1 = 0
        ' Every found flag is cleared first. Otherwise a placement from an earlier release could
        ' open a window or raise the counter again.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers. chiffre1g is paired with a target's d edge,
        ' chiffre1d with a g edge, and chiffre1h with a b edge. They are assigned on every release
        ' because the exercise code below reads these shared variables.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 6
        '-------------CONTOURS par le boucle FOR----------------
        For a = 1 To 61
            ' Only the odd suffixes 1, 3 and 5 are scanned as targets, so triangle24_4 (suffix 4)
            ' is never its own target. Names outside rows 1 to 61 are never found.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b ' Cet appel de variable va changer en même temps que les 2 boucle FOR
                ' Each generated name is compared with every control in Panel1, so one scan walks
                ' the control list 183 times.
                For Each ctrl In Panel1.Controls ' Application en quelque sorte de la boucle For "triangle" & a & "_" & b
                    If ctrl.Name = triangle Then ' Si la variable est égal au nom du triangle... on commence l'analyse de son environnement (localisation)
                        ' Disabled controls are the pieces already on the board. The height test
                        ' blocks snapping for a piece dropped less than one triangle1_1 height
                        ' above socle1's top. Such a drop falls through all three attempts and is
                        ' sent home at the end.
                        If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                            'S'il est invisible est s'il est haut à une certaine hauteur: 
                            ' enfin si les triangles ne sont pas joignables par le bas autrement dit si : 
                            'ils ne sont pas posés sur le socle. (tol book du déplacement)
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so the call must stay
                            ' before the test.
                            couleur_triangle()
                            'ON SAIT QUE LES TRIANGLES SONT TOUJOURS DES CARRES DE 103 (largeur et hauteur)
                            If triangle24_4.Top - ctrl.Top <= 10 And triangle24_4.Top - ctrl.Top >= -10 And triangle24_4.Left - (ctrl.Left + 30) <= 10 And triangle24_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' SI LA LIMITE DE 10 PIXELS EST DEPASSE LE TRIANGLE N'A EFFECTIVEMENT PAS ETE HEURTE MAIS n'est pas pour autantdéplacé sur le triangle voisin.
                                If couleur = 3 Or couleur = 4 Then ' Donc si le triangle est invisible ET que c'est de la même couleur que le triangle mobile
                                    ' chiffred is read right after chiffrage, so these three lines
                                    ' must keep this order.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'On vérifie que c'est un collage ou non du triangle autorisé.
                                    chiffrage()
                                    chiffre2d = chiffred 'on attribue le chiffre données par la function "chiffrage" à la variable qui stocke tous les chiffres de droite
                                    triangle24_4.Top = ctrl.Top 'Si toutes les conditions sont remplies le triangle aimanté se place au dessus du triangle a qui est collé
                                    triangle24_4.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it count as placed in every later
                                    ' scan, including scans run by other pieces.
                                    triangle24_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near miss of the wrong colour returns the piece to
                                    ' triangle24_1's position and leaves at once. No window opens
                                    ' and the counter does not change.
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '-----------------------RANGE par le boucle FOR------------------
        If trg1 = 1 Then 'trg1 c'est droite gauche première => on vérifie s'il n'y a pas deja un triangle collé a droite
            For c = 1 To 61 ' Si il existe déjà un triangle collé à droit
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then ' Si le triangle est invisible
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Si le triangle mobile est placé dans le bonne axe du voisin droit
                                If triangle24_4.Left + 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then
                                    ' Si la pantoufle a aucun comportement fautif voulu comme des essais de pantoufles perpendiculaires
                                    If couleur = 2 Or couleur = 4 Then
                                        ' Si elle y arrive et qu'elle est juchée sur l'aimant alors on ne doit pas la supprimer pour autant.
                                        ' elle reste en place et seul les triangles collés sont masqués le triangle libre étant reséize
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg 'on attribue le chiffre données par la function "chiffrage" à la variable qui stocke tous les chiffres de gauches
                                        trd1 = 1
                                    Else 'Si les conditions ne sont pas respectées et que la pantoufle est sur le triangle plateau
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        triangle24_4.Enabled = True
                                        'La pantoufle est donc à nouveau active
                                        Exit Sub ' On saute l'étape suivante.
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then 'Sachant que c'est le triangle aimanté qui détermine le placement du triangle en mouvement
            For f = 1 To 61 ' RANGE BAS 
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                '[si le tr.1 peut venir se loger au début ou s'il a un triangle deja collé vers le bas à rabattre à l'extinction nécessaire]
                                If triangle24_4.Top - 53 = ctrl3.Top And triangle24_4.Left = ctrl3.Left Then
                                    ' si c'est un "PANTOUFLAGE" de la bonne couleur
                                    If couleur = 1 Or couleur = 4 Then 'ou si c'est un pantouflage de la bonne couleur
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' On annule tout si les conditions ne sont pas remplies
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        triangle24_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' -------------------------POSITION PANTOUFLE FAUTIVE-------------------------
        For h = 1 To 61 ' si la pantoufle est placée sur le triangle voisin de gauche celle-ci soi pas être repositionné à sa forme initiale
            ' This scan uses the even suffixes 2, 4 and 6. If a placed one sits at exactly the
            ' same spot, the drop is rejected. The name test stops triangle24_4, which is now
            ' disabled, from matching itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then ' Si on teste la pantoufle invisible sur le 4 trinagle :
                        If ctrl4.Enabled = False Then
                            If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And ctrl4.Name <> "triangle24_4" Then
                                ' Enabled is restored so the piece can be dragged again from its
                                ' start position.
                                triangle24_4.Enabled = True
                                triangle24_4.Top = triangle24_1.Top
                                triangle24_4.Left = triangle24_1.Left
                                triangle24_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '-----------CALCULSEUL-------------
        'Faire une patie par ifte en vérifiant les positions et les chiffres sur chacun des calculs seul'
        If trg1 = 1 Then
            ' The window opens only for a completed snap, because every rejection above has
            ' already left the handler.
            Dim actu As New calculseul
            actu.Show()
            ' The first exercise pairs the target's d-edge number with this piece's chiffre1g.
            ' Codes 1 to 4 select the sign shown.
            If operation = 1 Then
                actu.chiffre1.Text = chiffre2d
                actu.chiffre2.Text = chiffre1g
                actu.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first so the difference is never negative. Example:
                ' chiffre2d 4 and chiffre1g 9 show as "9 - 4". Equal numbers take the Else branch
                ' and give the same display.
                If chiffre2d > chiffre1g Then
                    actu.chiffre1.Text = chiffre2d
                    actu.chiffre2.Text = chiffre1g
                Else
                    actu.chiffre1.Text = chiffre1g
                    actu.chiffre2.Text = chiffre2d
                End If
                actu.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Int(Rnd() * 2 + 1) is 1 or 2 with equal odds, so the factor order is random.
                ' Randomize reseeds from the system timer before each draw.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    actu.chiffre1.Text = chiffre2d
                    actu.chiffre2.Text = chiffre1g
                Else
                    actu.chiffre1.Text = chiffre1g
                    actu.chiffre2.Text = chiffre2d
                End If
                actu.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so 9 and 4 show as "9 : 4". The
                ' quotient does not have to be whole.
                If chiffre2d > chiffre1g Then
                    actu.chiffre1.Text = chiffre2d
                    actu.chiffre2.Text = chiffre1g
                Else
                    actu.chiffre1.Text = chiffre1g
                    actu.chiffre2.Text = chiffre2d
                End If
                actu.signe1.Text = ":"
            End If
            ' Deuxème opérations
            If trd1 = 1 Then
                ' The second exercise exists only when a right-hand neighbour was accepted. It
                ' pairs that neighbour's g-edge number with chiffre1d.
                If operation = 1 Then
                    actu.chiffre3.Text = chiffre3g
                    actu.chiffre4.Text = chiffre1d
                    actu.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        actu.chiffre3.Text = chiffre3g
                        actu.chiffre4.Text = chiffre1d
                    Else
                        actu.chiffre3.Text = chiffre1d
                        actu.chiffre4.Text = chiffre3g
                    End If
                    actu.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        actu.chiffre3.Text = chiffre3g
                        actu.chiffre4.Text = chiffre1d
                    Else
                        actu.chiffre3.Text = chiffre1d
                        actu.chiffre4.Text = chiffre3g
                    End If
                    actu.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        actu.chiffre3.Text = chiffre3g
                        actu.chiffre4.Text = chiffre1d
                    Else
                        actu.chiffre3.Text = chiffre1d
                        actu.chiffre4.Text = chiffre3g
                    End If
                    actu.signe2.Text = ":"
                End If
            End If

            ' Troisième opération à afficher
            If trh1 = 1 Then
                ' The third exercise pairs the b-edge number of the piece above with chiffre1h.
                If operation = 1 Then
                    actu.chiffre5.Text = chiffre4b
                    actu.chiffre6.Text = chiffre1h
                    actu.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        actu.chiffre5.Text = chiffre4b
                        actu.chiffre6.Text = chiffre1h
                    Else
                        actu.chiffre5.Text = chiffre1h
                        actu.chiffre6.Text = chiffre4b
                    End If
                    actu.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        actu.chiffre5.Text = chiffre4b
                        actu.chiffre6.Text = chiffre1h
                    Else
                        actu.chiffre5.Text = chiffre1h
                        actu.chiffre6.Text = chiffre4b
                    End If
                    actu.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        actu.chiffre5.Text = chiffre4b
                        actu.chiffre6.Text = chiffre1h
                    Else
                        actu.chiffre5.Text = chiffre1h
                        actu.chiffre6.Text = chiffre4b
                    End If
                    actu.signe3.Text = ":"
                End If
            End If
            'Si on a rein posé, Pour le triangle en haut il faut cacher les chiffres automatiques
            'Si on a rein posé, Pour le triangle en bas il faut cacher les chiffres automatiques
            If trd1 = 0 Then
                ' Exercise rows with no neighbour show "/" and their answer boxes are disabled.
                actu.chiffre3.Text = "/"
                actu.chiffre4.Text = "/"
                actu.resultat2.Text = "/"
                actu.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                actu.chiffre5.Text = "/"
                actu.chiffre6.Text = "/"
                actu.resultat3.Text = "/"
                actu.resultat3.Enabled = False
            End If
            ' With only the first exercise there is nothing to add up, so the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                actu.total.Text = "/"
                actu.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a label made of nombrechiffre and
            ' " x". Labels for exercise rows that were not filled are left untouched.
            If chiffremultiple = 1 Then
                actu.m1.Text = nombrechiffre & " " & "x"
                actu.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    actu.m3.Text = nombrechiffre & " " & "x"
                    actu.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    actu.m5.Text = nombrechiffre & " " & "x"
                    actu.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If


        ' TRIANGLES DE DROITE VERS LA GAUCHE
        '-------------CONTOURS PARTIE DROITEgauche----------------


        If trg1 = 0 Then
            ' This runs only when no right-side snap happened. It mirrors the first attempt: it
            ' uses the target's g edge and places the piece 30 px to the target's left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 px window, centred 30 px left of the target.
                                If triangle24_4.Top - ctrl.Top <= 10 And triangle24_4.Top - ctrl.Top >= -10 And triangle24_4.Left - (ctrl.Left - 30) <= 10 And triangle24_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then ' Donc si le triangle est invisible ET que c'est de la même couleur que le triangle mobile
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'On vérifie que c'est un collage ou non du triangle autorisé.
                                        chiffrage()
                                        chiffre2g = chiffreg 'on attribue le chiffre données par la function "chiffrage" à la variable qui stocke tous les chiffres de gauches
                                        triangle24_4.Top = ctrl.Top 'Si toutes les conditions sont remplies le triangle aimanté se place au dessus du triangle a qui est collé
                                        triangle24_4.Left = ctrl.Left - 30
                                        triangle24_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path.
                                        gauche = 1
                                    Else
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------------RANGE PARTIE DROITEgauche------------------
            If trg2 = 1 Then 'trg1 c'est droite gauche première => on vérifie s'il n'y a pas deja un triangle collé a droite
                For c = 1 To 61 ' Si il existe déjà un triangle collé à droit
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' Si le triangle est invisible
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Si le triangle mobile est placé dans le bonne axe du voisin droit
                                    If triangle24_4.Left - 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then
                                        ' Si la pantoufle a aucun comportement fautif voulu comme des essais de pantoufles perpendiculaires
                                        If couleur = 3 Or couleur = 4 Then
                                            ' Si elle y arrive et qu'elle est juchée sur l'aimant alors on ne doit pas la supprimer pour autant.
                                            ' elle reste en place et seul les triangles collés sont masqués le triangle libre étant reséize
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else 'Si les conditions ne sont pas respectées et que la pantoufle est sur le triangle plateau
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            'La pantoufle est donc à nouveau active
                                            Exit Sub ' On saute l'étape suivante.
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then 'Sachant que c'est le triangle aimanté qui détermine le placement du triangle en mouvement
                For f = 1 To 61 ' RANGE BAS 
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    '[si le tr.1 peut venir se loger au début ou s'il a un triangle deja collé vers le bas à rabattre à l'extinction nécessaire]
                                    If triangle24_4.Top - 53 = ctrl3.Top And triangle24_4.Left = ctrl3.Left Then
                                        ' si c'est un "PANTOUFLAGE" de la bonne couleur
                                        If couleur = 1 Or couleur = 4 Then 'ou si c'est un pantouflage de la bonne couleur
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' On annule tout si les conditions ne sont pas remplies
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' si la pantoufle est placée sur le triangle voisin de droite celle-ci soi pas être repositionné à sa forme initiale
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then ' Si on teste la pantoufle invisible sur le 4 trinagle :
                            If ctrl4.Enabled = False Then
                                If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And ctrl4.Name <> "triangle24_4" Then
                                    triangle24_4.Enabled = True
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    triangle24_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-----------CALCULSEUL-------------
            'Faire une patie par ifte en vérifiant les positions et les chiffres sur chacun des calculs seul'
            If trg2 = 1 Then
                ' Operands for this branch: the target's g-edge number with chiffre1d, then the
                ' left neighbour's d-edge number with chiffre1g, then the piece above with
                ' chiffre1h.
                Dim actu As New calculseul
                actu.Show()
                If operation = 1 Then
                    actu.chiffre1.Text = chiffre2g
                    actu.chiffre2.Text = chiffre1d
                    actu.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        actu.chiffre1.Text = chiffre2g
                        actu.chiffre2.Text = chiffre1d
                    Else
                        actu.chiffre1.Text = chiffre1d
                        actu.chiffre2.Text = chiffre2g
                    End If
                    actu.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        actu.chiffre1.Text = chiffre2g
                        actu.chiffre2.Text = chiffre1d
                    Else
                        actu.chiffre1.Text = chiffre1d
                        actu.chiffre2.Text = chiffre2g
                    End If
                    actu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        actu.chiffre1.Text = chiffre2g
                        actu.chiffre2.Text = chiffre1d
                    Else
                        actu.chiffre1.Text = chiffre1d
                        actu.chiffre2.Text = chiffre2g
                    End If
                    actu.signe1.Text = ":"
                End If
                ' Deuxème opérations
                If trd2 = 1 Then
                    If operation = 1 Then
                        actu.chiffre3.Text = chiffre3d
                        actu.chiffre4.Text = chiffre1g
                        actu.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            actu.chiffre3.Text = chiffre3d
                            actu.chiffre4.Text = chiffre1g
                        Else
                            actu.chiffre3.Text = chiffre1g
                            actu.chiffre4.Text = chiffre3d
                        End If
                        actu.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            actu.chiffre3.Text = chiffre3d
                            actu.chiffre4.Text = chiffre1g
                        Else
                            actu.chiffre3.Text = chiffre1g
                            actu.chiffre4.Text = chiffre3d
                        End If
                        actu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            actu.chiffre3.Text = chiffre3d
                            actu.chiffre4.Text = chiffre1g
                        Else
                            actu.chiffre3.Text = chiffre1g
                            actu.chiffre4.Text = chiffre3d
                        End If
                        actu.signe2.Text = ":"
                    End If
                End If

                ' Troisième opération à afficher
                If trh2 = 1 Then
                    If operation = 1 Then
                        actu.chiffre5.Text = chiffre4b
                        actu.chiffre6.Text = chiffre1h
                        actu.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            actu.chiffre5.Text = chiffre4b
                            actu.chiffre6.Text = chiffre1h
                        Else
                            actu.chiffre5.Text = chiffre1h
                            actu.chiffre6.Text = chiffre4b
                        End If
                        actu.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            actu.chiffre5.Text = chiffre4b
                            actu.chiffre6.Text = chiffre1h
                        Else
                            actu.chiffre5.Text = chiffre1h
                            actu.chiffre6.Text = chiffre4b
                        End If
                        actu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            actu.chiffre5.Text = chiffre4b
                            actu.chiffre6.Text = chiffre1h
                        Else
                            actu.chiffre5.Text = chiffre1h
                            actu.chiffre6.Text = chiffre4b
                        End If
                        actu.signe3.Text = ":"
                    End If
                End If
                'Si on a rein posé, Pour le triangle en haut il faut cacher les chiffres automatiques
                'Si on a rein posé, Pour le triangle en bas il faut cacher les chiffres automatiques
                If trd2 = 0 Then
                    actu.chiffre3.Text = "/"
                    actu.chiffre4.Text = "/"
                    actu.resultat2.Text = "/"
                    actu.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    actu.chiffre5.Text = "/"
                    actu.chiffre6.Text = "/"
                    actu.resultat3.Text = "/"
                    actu.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    actu.total.Text = "/"
                    actu.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    actu.m1.Text = nombrechiffre & " " & "x"
                    actu.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        actu.m3.Text = nombrechiffre & " " & "x"
                        actu.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        actu.m5.Text = nombrechiffre & " " & "x"
                        actu.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If
        ' TRIANGLES EN COLONNES
        '-------------CONTOURS PARTIE BAS----------------
        If trg1 = 0 And trg2 = 0 Then
            ' This runs only when neither horizontal snap happened. The target's b edge must be
            ' colour 1 or 4, and its number is paired with chiffre1h.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                'UP
                                If triangle24_4.Top - ctrl.Top - 53 <= 10 And triangle24_4.Top - ctrl.Top - 53 >= -10 And triangle24_4.Left - ctrl.Left <= 10 And triangle24_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then ' Donc si le triangle est invisible ET que c'est de la même couleur que le triangle mobile
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'On vérifie que c'est un collage ou non du triangle autorisé.
                                        chiffrage()
                                        chiffre2b = chiffreb 'on attribue le chiffre données par la function "chiffrage" à la variable qui stocke tous les chiffres du bas
                                        triangle24_4.Top = ctrl.Top + 53 'Si toutes les conditions sont remplies le triangle aimanté se place au dessus du triangle a qui est collé
                                        triangle24_4.Left = ctrl.Left
                                        triangle24_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------------RANGE BAS------------------
            If trg3 = 1 Then 'trg1 c'est droite gauche première => on vérifie s'il n'y a pas deja un triangle collé a droite
                For c = 1 To 61 ' Si il existe déjà un triangle collé à droit
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' Si le triangle est invisible
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Si le triangle mobile est placé dans le bonne axe du voisin droit
                                    If triangle24_4.Left - 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then
                                        ' Si la pantoufle a aucun comportement fautif voulu comme des essais de pantoufles perpendiculaires
                                        If couleur = 3 Or couleur = 4 Then
                                            ' Si elle y arrive et qu'elle est juchée sur l'aimant alors on ne doit pas la supprimer pour autant.
                                            ' elle reste en place et seul les triangles collés sont masqués le triangle libre étant reséize
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else 'Si les conditions ne sont pas respectées et que la pantoufle est sur le triangle plateau
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            'La pantoufle est donc à nouveau active
                                            Exit Sub ' On saute l'étape suivante.
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then 'Sachant que c'est le triangle aimanté qui détermine le placement du triangle en mouvement
                For f = 1 To 61 ' RANGE BAS 
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    '[si le tr.1 peut venir se loger au début ou s'il a un triangle deja collé vers le bas à rabattre à l'extinction nécessaire]
                                    If triangle24_4.Left + 30 = ctrl3.Left And triangle24_4.Top = ctrl3.Top Then
                                        ' si c'est un "PANTOUFLAGE" de la bonne couleur
                                        If couleur = 2 Or couleur = 4 Then 'ou si c'est un pantouflage de la bonne couleur
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' On annule tout si les conditions ne sont pas remplies
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'REPOSITION FAUTIVE
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then ' Si on teste la pantoufle invisible sur le 4 trinagle :
                            If ctrl4.Enabled = False Then
                                If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And ctrl4.Name <> "triangle24_4" Then
                                    triangle24_4.Enabled = True
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    triangle24_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-----------CALCULSEUL-------------
            'Avec vérification des emplacements
            If trg3 = 1 Then
                ' Operands for this branch: the target's b-edge number with chiffre1h, then the
                ' left neighbour's d-edge number with chiffre1g, then the right neighbour's g-edge
                ' number with chiffre1d.
                Dim actu As New calculseul
                actu.Show()
                If operation = 1 Then
                    actu.chiffre1.Text = chiffre2b
                    actu.chiffre2.Text = chiffre1h
                    actu.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        actu.chiffre1.Text = chiffre2b
                        actu.chiffre2.Text = chiffre1h
                    Else
                        actu.chiffre1.Text = chiffre1h
                        actu.chiffre2.Text = chiffre2b
                    End If
                    actu.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        actu.chiffre1.Text = chiffre2b
                        actu.chiffre2.Text = chiffre1h
                    Else
                        actu.chiffre1.Text = chiffre1h
                        actu.chiffre2.Text = chiffre2b
                    End If
                    actu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        actu.chiffre1.Text = chiffre2b
                        actu.chiffre2.Text = chiffre1h
                    Else
                        actu.chiffre1.Text = chiffre1h
                        actu.chiffre2.Text = chiffre2b
                    End If
                    actu.signe1.Text = ":"
                End If
                ' Deuxème opérations
                If trd3 = 1 Then
                    If operation = 1 Then
                        actu.chiffre3.Text = chiffre3d
                        actu.chiffre4.Text = chiffre1g
                        actu.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            actu.chiffre3.Text = chiffre3d
                            actu.chiffre4.Text = chiffre1g
                        Else
                            actu.chiffre3.Text = chiffre1g
                            actu.chiffre4.Text = chiffre3d
                        End If
                        actu.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            actu.chiffre3.Text = chiffre3d
                            actu.chiffre4.Text = chiffre1g
                        Else
                            actu.chiffre3.Text = chiffre1g
                            actu.chiffre4.Text = chiffre3d
                        End If
                        actu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            actu.chiffre3.Text = chiffre3d
                            actu.chiffre4.Text = chiffre1g
                        Else
                            actu.chiffre3.Text = chiffre1g
                            actu.chiffre4.Text = chiffre3d
                        End If
                        actu.signe2.Text = ":"
                    End If
                End If

                ' Troisième opération à afficher
                If trh3 = 1 Then
                    If operation = 1 Then
                        actu.chiffre5.Text = chiffre4g
                        actu.chiffre6.Text = chiffre1d
                        actu.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            actu.chiffre5.Text = chiffre4g
                            actu.chiffre6.Text = chiffre1d
                        Else
                            actu.chiffre5.Text = chiffre1d
                            actu.chiffre6.Text = chiffre4g
                        End If
                        actu.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            actu.chiffre5.Text = chiffre4g
                            actu.chiffre6.Text = chiffre1d
                        Else
                            actu.chiffre5.Text = chiffre1d
                            actu.chiffre6.Text = chiffre4g
                        End If
                        actu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            actu.chiffre5.Text = chiffre4g
                            actu.chiffre6.Text = chiffre1d
                        Else
                            actu.chiffre5.Text = chiffre1d
                            actu.chiffre6.Text = chiffre4g
                        End If
                        actu.signe3.Text = ":"
                    End If
                End If
                'Si on a rein posé, Pour le triangle en haut il faut cacher les chiffres automatiques
                'Si on a rein posé, Pour le triangle en bas il faut cacher les chiffres automatiques
                If trd3 = 0 Then
                    actu.chiffre3.Text = "/"
                    actu.chiffre4.Text = "/"
                    actu.resultat2.Text = "/"
                    actu.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    actu.chiffre5.Text = "/"
                    actu.chiffre6.Text = "/"
                    actu.resultat3.Text = "/"
                    actu.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    actu.total.Text = "/"
                    actu.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    actu.m1.Text = nombrechiffre & " " & "x"
                    actu.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        actu.m3.Text = nombrechiffre & " " & "x"
                        actu.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        actu.m5.Text = nombrechiffre & " " & "x"
                        actu.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If

        ' Extinction pantouflages si le triangle n'a pas été trouvé à l'un des endroits attendus.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Nothing snapped, which includes a drop too low on the board. The piece goes back to
            ' triangle24_1's position and stays enabled, since no snap disabled it.
            triangle24_4.Top = triangle24_1.Top
            triangle24_4.Left = triangle24_1.Left
        End If
        ' Compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' This counts only completed placements, because every rejection exited earlier.
            ' compteur shows the running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
#End Region
End Class
