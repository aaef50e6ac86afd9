Imports AxTransPicture

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drop handler for triangle10_1. It looks for a placed first neighbour on one side, then the
    ''' other side, then below, in that order. The second and third searches only run when the
    ''' earlier ones found nothing, so one drop opens at most one calculseul window. A successful
    ''' first match snaps the tile, reads up to two further neighbours for rows 2 and 3, then opens
    ''' the question.
    ''' </summary>
    Private Sub triangle10_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_1.MouseUpEvent

        'clic droit de la souris pour bon calcul
        If e.button = 2 Then triangle10_1.Visible = False : triangle10_2.Visible = True : triangle10_2.BringToFront() : Exit Sub
        ' The right button swaps this tile for triangle10_2. The handler then leaves, so a right
        ' click cannot snap the tile or open a question.
        If e.button = 1 Then _mouseDown = False

        'efface les chiffres créés au lancement
        trg1 = 0 : trd1 = 0 : trh1 = 0
        ' These flags are not declared in this handler, so they keep their values between drops.
        ' They are cleared first; otherwise a match from an earlier drop would open a question or
        ' bump the counter.
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        '********************************                                             ********************************
        '******************************** CREE UNE QUESTION SI PLACEMENT CORRECT DU "1"********************************
        '*****************************************       EN ROUGE DROIT       *****************************************
        '********************************                                             ********************************

        'donne une valeur à chiffre1d permettant de créer un calcul corresponds au placement 
        chiffre1g = 3 : chiffre1d = 7 : chiffre1b = 2

        ' chiffre1g, chiffre1d and chiffre1b above are this tile's fixed operands. chiffre1g pairs
        ' with chiffre2d, or with chiffre3d in row 2 of the other branches. chiffre1d pairs with
        ' chiffre3g or chiffre2g. chiffre1b pairs with chiffre4h and chiffre2h.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' Names are "triangle" + 1..61 + "_" + 2, 4 or 6, which makes 183 names, and each
                ' one walks every control in Panel1. Only even suffixes are first-neighbour
                ' candidates, so triangle10_1 never matches itself here. If several in-range
                ' neighbours qualify, each later one overwrites chiffre2d and the snapped
                ' position.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                'recherche les boutons correspondant à la recherche pour comparer leur placement
                For Each ctrl In Panel1.Controls

                    ' Besides being disabled, a first neighbour must have its Top more than one
                    ' tile height (triangle1_1.Height) above socle1. The follow-up searches have
                    ' no such limit.
                    If ctrl.Name = triangle Then

                        'sélectionne le triangle de départ si placement possible "haut" et "droit"
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight characters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". A length of 12 covers every suffix
                            ' up to "61_6". couleur1 is assigned just before couleur_triangle is
                            ' called, and couleur is tested just after, so keep that order when
                            ' moving these lines.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" 'donne le chiffre à positionner à droite du "1"
                            couleur_triangle()

                            'vérifie que la recherche se fait pour le haut puis à droite du triangle
                            If triangle10_1.Top - ctrl.Top <= 10 And triangle10_1.Top - ctrl.Top >= -10 And triangle10_1.Left - (ctrl.Left + 30) <= 10 And triangle10_1.Left - (ctrl.Left + 30) >= -10 Then

                                'vérifie que la couleur du chiffre est bien "violet" ou "vert", pour faire une addition ou multiplication
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre is given the same key as couleur1. chiffrage is
                                    ' called after it is set, and chiffred is read straight after
                                    ' the call.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exactly ctrl.Left + 30 and ctrl.Top is required.
                                    ' The follow-up searches below compare positions with exact
                                    ' equality, not with the ±10 pixel window used to accept the
                                    ' drop. Example: a drop at Left 137 beside a tile at Left 100
                                    ' gives 137 - 130 = 7, inside the window, and the tile is
                                    ' moved to 130.
                                    triangle10_1.Top = ctrl.Top
                                    triangle10_1.Left = ctrl.Left + 30
                                    ' Enabled = False marks a tile as placed. Every search in this
                                    ' handler accepts only disabled tiles as neighbours, so a
                                    ' snapped tile must be re-enabled whenever it is sent back
                                    ' later.
                                    triangle10_1.Enabled = False
                                    trg1 = 1

                                Else

                                    'triangle continue sur sa lancée
                                    triangle10_1.Top = triangle10_2.Top
                                    ' A neighbour in range with the wrong colour sends the tile
                                    ' back to triangle10_2's position and ends the whole handler
                                    ' at once. This happens even if another neighbour matched
                                    ' earlier in the loop: no question opens and the counter is
                                    ' not changed.
                                    triangle10_1.Left = triangle10_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        '********************************                                 ********************************
        '********************************RECHERCHES "UNITE" BOUTON SUIVANT********************************
        '********************************                                 ********************************

        'donne le numéro du bouton suivant placé en bas à droite du bouton du triangle1 (couleur vert)
        If trg1 = 1 Then

            ' Follow-ups measure from the snapped position, so they only run when trg1 = 1. A
            ' follow-up that finds nothing leaves trd1 or trh1 at 0, and its row is later shown as
            ' "/".
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    'recherche les boutons correspondant à la recherche
                    For Each ctrl2 In Panel1.Controls

                        'donne le nom du triangle vert pour comparer son placement
                        If ctrl2.Name = triangle2 Then

                            'si placement bouton vert possible à droite du premier bouton violet placé vérifié s'il a la bonne couleur
                            If ctrl2.Enabled = False Then

                                ' Row 2 needs a disabled tile exactly 30 pixels away at the same
                                ' Top, on the opposite side from the first neighbour. There is no
                                ' tolerance because triangle10_1 is already snapped.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" 'donne le chiffre à positionner dessous le "1"
                                couleur_triangle()

                                'teste s'il est en bonne position pour un triangle dessous le précédent violet
                                If triangle10_1.Left + 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then

                                    'vérifie que la couleur du chiffre soit bien "vert" ou "rose", multiplication et division
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        'triangle continue sur sa lancée
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        ' The snap above disabled this tile, so it is re-enabled
                                        ' before going back. The first-level exits do not touch
                                        ' Enabled because no snap has happened there yet.
                                        triangle10_1.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If


                    Next

                Next

            Next

        End If

        '********************************                                    ********************************
        '******************************** RECHERCHES "DIZAINE" BOUTON SUIVANT********************************
        '********************************                                    ********************************

        'le bouton du triangle1 est de couleur vert, donc le bouton à placer est en haut à droite de ce premier bouton
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    'recherche les boutons correspondant à la recherche
                    For Each ctrl3 In Panel1.Controls

                        'donne le nom du triangle jaune pour comparer son placement
                        If ctrl3.Name = triangle3 Then

                            'si placement bouton jaune possible en haut à droite du premier bouton vert placé vérifié s'il a la bonne couleur
                            If ctrl3.Enabled = False Then

                                ' Row 3 needs a disabled tile at the same Left whose Top is
                                ' exactly 53 pixels lower.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" 'donne le chiffre à positionner en haut à droite du "1"
                                couleur_triangle()

                                'teste s'il est en bonne position pour un triangle dessous le précédent violet
                                If triangle10_1.Top + 53 = ctrl3.Top And triangle10_1.Left = ctrl3.Left Then

                                    'vérifie que la couleur du chiffre soit bien "vert" ou "bleu", multiplication ou centaine
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        'triangle continue sur sa lancée
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        triangle10_1.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Cette boucle efface tous les nombres si le triangle est replacé d'où il a été déplacé

        For h = 1 To 61

            ' Only suffixes 1, 3 and 5 are checked here, which is the set triangle10_1 belongs to.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                'recherche les boutons correspondant à la recherche
                For Each ctrl4 In Panel1.Controls

                    ' The name test matters because triangle10_1 has an odd suffix and is itself
                    ' disabled after a snap. Without the test, the tile would always match its own
                    ' position and be sent back. Any other disabled tile with suffix 1, 3 or 5
                    ' sitting at exactly the snapped Top and Left makes the drop void. The tile
                    ' then returns to triangle10_2's spot and the handler ends before any question
                    ' or count.
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            'Cette ligne vérifie si le triangle1 est placé sur la position initiale
                            If (triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1") Then

                                'Le triangle10_1 est réactivé et les positions Left et Top deviennent identiques au triangle10_2
                                triangle10_1.Enabled = True
                                triangle10_1.Top = triangle10_2.Top
                                triangle10_1.Left = triangle10_2.Left
                                triangle10_1.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' The question opens only after the restore check above has let the drop stand. Assigning
        ' the numeric digits to the Text properties relies on implicit conversion to String.
        If trg1 = 1 Then

            ' A new calculseul window is created for every accepted drop. It is shown first, and
            ' all its labels are filled later in this same handler.
            Dim calcul As New calculseul
            calcul.Show()

            ' Si l'opération = addition (1)
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

                ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
            ElseIf operation = 2 Then

                ' Putting the larger value first keeps the difference non-negative. For example, 4
                ' and 3 give "4 - 3", while 2 and 3 give "3 - 2". Equal digits take the Else
                ' branch and give "n - n" = 0.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

                ' Si l'opération = multiplication (3), l'ordre est alétoire
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3). Int then yields
                ' 1 or 2 with equal chance, which picks the operand order. Randomize reseeds from
                ' the system timer on each call.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

                ' Si l'opération = division (4), pour éviter d'avoir un reste, le grand chiffre doit toujours être en premier
            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule, so 6 and 3 give "6 : 3". Equal digits
                ' give "n : n".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' Row 2 pairs chiffre3g with chiffre1d, using the same per-operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                    ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"

                    ' Si l'opération = multiplication (3), l'ordre est alétoire
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                    ' Si l'opération = division (4), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then

                ' Si l'opération = addition (1)
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                    ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "-"

                    ' Si l'opération = multiplication (3), l'ordre est alétoire
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"

                    ' Si l'opération = division (4), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = ":"

                End If
            End If

            ' A row with no matching follow-up tile shows "/" in every field, and its answer box
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' With neither extra row there is only one calculation, so the total box is also set
            ' to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple = 1, each operand label of a filled row gets a prefix, e.g. "10
            ' x" for nombrechiffre = 10. Rows shown as "/" get no prefix.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If

        '********************************                                         ********************************
        '******************************** CREE UNE QUESTION SI PLACEMENT CORRECT ********************************
        '******************************************               EN ROUGE GAUCHE        *****************************
        '****************************** RECHERCHES UNITE DU PLACEMENT GAUCHE DU "1" ********************************

        If trg1 = 0 Then

            'donne le numéro du bouton suivant placé en bas à gauche du bouton du triangle1 (couleur violet)
            For a = 1 To 61

                ' Mirror of the first search, reached only when trg1 = 0. The drop must land
                ' within 10 pixels of 30 pixels to the left of a placed tile, which then supplies
                ' chiffre2g.
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    'recherche les boutons correspondant à la recherche
                    For Each ctrl In Panel1.Controls

                        'donne le nom du triangle violet pour comparer son placement
                        If ctrl.Name = triangle Then

                            'si placement bouton violet possible à gauche du premier bouton rouge vérifié s'il a la bonne couleur
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" 'donne le chiffre à positionner à gauche du "1"
                                couleur_triangle()

                                'teste s'il est en bonne position pour un triangle en gauche du "1"
                                If triangle10_1.Top - ctrl.Top <= 10 And triangle10_1.Top - ctrl.Top >= -10 And
                               triangle10_1.Left - (ctrl.Left - 30) <= 10 And triangle10_1.Left - (ctrl.Left - 30) >= -10 Then

                                    'vérifie que la couleur du chiffre soit bien "vert" ou "rose" pour faire une multiplication ou division
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_1.Top = ctrl.Top
                                        ' Snapped to exactly ctrl.Left - 30 so the exact-offset
                                        ' follow-up tests below can match.
                                        triangle10_1.Left = ctrl.Left - 30
                                        triangle10_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        'triangle continue sur sa lancée
                                        triangle10_1.Top = triangle10_2.Top
                                        ' As in the first search, the tile has not been snapped on
                                        ' this path, so Enabled is left unchanged.
                                        triangle10_1.Left = triangle10_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            '********************************                                        ********************************
            '******************************** RECHERCHES "UNITE" DU PLACEMENT GAUCHE ********************************
            '********************************                                        ********************************

            'donne le numéro du bouton suivant placé en bas à droite du bouton du triangle1 (couleur vert)
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        'recherche les boutons correspondant à la recherche
                        For Each ctrl2 In Panel1.Controls

                            'donne le nom du triangle vert pour comparer son placement
                            If ctrl2.Name = triangle2 Then

                                'si placement bouton vert possible à droite du premier bouton violet placé vérifié s'il a la bonne couleur
                                If ctrl2.Enabled = False Then

                                    ' Row 2 here looks exactly 30 pixels to the left at the same
                                    ' Top, on the opposite side from the first neighbour.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'donne le chiffre à positionner dessous le "1"
                                    couleur_triangle()

                                    'teste s'il est en bonne position pour un triangle dessous le précédent violet
                                    If triangle10_1.Left - 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then

                                        'vérifie que la couleur du chiffre soit bien "violet" ou "vert", addition ou multiplication
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            'triangle continue sur sa lancée
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            ' The snap in this branch disabled the tile, so it is
                                            ' re-enabled before going back.
                                            triangle10_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            '********************************                                     ********************************
            '******************************** RECHERCHES "DIZAINE" BOUTON SUIVANT ********************************
            '********************************                                     ********************************

            'le bouton du triangle1 est de couleur vert, donc le bouton à placer est en haut à droite de ce premier bouton
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        'recherche les boutons correspondant à la recherche
                        For Each ctrl3 In Panel1.Controls

                            'donne le nom du triangle jaune pour comparer son placement
                            If ctrl3.Name = triangle3 Then

                                'si placement bouton jaune possible en haut à droite du premier bouton vert placé vérifié s'il a la bonne couleur
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" 'donne le chiffre à positionner en haut à droite du "1"
                                    couleur_triangle()

                                    'teste s'il est en bonne position pour un triangle dessous le précédent violet
                                    If triangle10_1.Top + 53 = ctrl3.Top And triangle10_1.Left = ctrl3.Left Then

                                        'vérifie que la couleur du chiffre soit bien "vert" ou "bleu", multiplication ou centaine
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            'triangle continue sur sa lancée
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            'Cette boucle efface tous les nombres si le triangle est replacé d'où il a été déplacé

            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    'recherche les boutons correspondant à la recherche
                    For Each ctrl4 In Panel1.Controls

                        ' Same restore rule as after the first search: the name test keeps the
                        ' tile from matching itself.
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                'Cette ligne vérifie si le triangle1 est placé sur la position initiale
                                If (triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1") Then

                                    'Le triangle10_1 est réactivé et les positions Left et Top deviennent identiques au triangle10_2
                                    triangle10_1.Enabled = True
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    triangle10_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row 1 here pairs chiffre2g with chiffre1d, the reverse of the first branch. Row 2
            ' pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                    ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                ElseIf operation = 2 Then

                    ' Same larger-first rule, keeping the difference non-negative.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"

                    ' Si l'opération = multiplication (3), l'ordre est alétoire
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "x"

                    ' Si l'opération = division (4), pour éviter d'avoir un reste, le grand chiffre doit toujours être en premier
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                        ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                        ' Si l'opération = multiplication (3), l'ordre est alétoire
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                        ' Si l'opération = division (4), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    ' Si l'opération = addition (1)
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                        ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"

                        ' Si l'opération = multiplication (3), l'ordre est alétoire
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"

                        ' Si l'opération = division (4), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = ":"

                    End If
                End If

                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If

        '********************************                                         ********************************
        '******************************** CREE UNIQUEMENT UNE QUESTION SI PLACEMENT CORRECT ********************************
        '****************************************                 DESSOUS                 **************************************
        '******************************** RECHERCHES "UNITE DE DESSOUS" ********************************

        'aucun bouton sur les côtés on cherche vers le bas
        If trg1 = 0 And trg2 = 0 Then

            'donne le numéro du bouton suivant placé en bas du bouton du triangle1 (couleur rose)
            For a = 1 To 61

                ' Reached only when neither side matched. The drop must land within 10 pixels of
                ' 53 pixels above a placed tile. Example: with the neighbour at Top 200, a drop at
                ' Top 140 gives 140 - 200 + 53 = -7, which is inside the window.
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    'recherche les boutons correspondant à la recherche
                    For Each ctrl In Panel1.Controls

                        'donne le nom du triangle rose pour comparer son placement
                        If ctrl.Name = triangle Then

                            'si placement bouton rose possible en bas du premier bouton rouge, par rapport à son unité, vérifié s'il a la bonne couleur
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"  'donne le chiffre à positionner dessous le "1" (couleur bleu)
                                couleur_triangle()

                                'teste s'il est en bonne position pour un triangle dessous le précédent triangle haut
                                If triangle10_1.Top - ctrl.Top + 53 <= 10 And triangle10_1.Top - ctrl.Top + 53 >= -10 And
                                triangle10_1.Left - ctrl.Left <= 10 And triangle10_1.Left - ctrl.Left >= -10 Then

                                    'vérifie que la couleur du chiffre soit bien "bleu" ou "vert" pour faire une multiplication ou centaine
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h" 'donne la couleur du chiffre à placer
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapped to exactly 53 above so the same-Top, ±30
                                        ' follow-up tests below can match.
                                        triangle10_1.Top = ctrl.Top - 53 'permet de placer le prochain triangle vert vers le haut
                                        triangle10_1.Left = ctrl.Left
                                        triangle10_1.Enabled = False
                                        trg3 = 1

                                    Else

                                        'triangle continue sur sa lancée
                                        triangle10_1.Top = triangle10_2.Top
                                        ' No snap has happened yet on this path, so Enabled stays
                                        ' as it was.
                                        triangle10_1.Left = triangle10_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            '********************************                        ********************************
            '******************************** RECHERCHE DES "UNITE" ********************************
            '********************************                        ********************************

            'donne le numéro du bouton suivant placé en bas à gauche du bouton du triangle1 (couleur violet)
            If trg3 = 1 Then

                ' Both follow-up searches in this branch set trd3. One looks 30 pixels left for
                ' chiffre3d, the other 30 pixels right for chiffre3g. Row 2 of the question reads
                ' chiffre3d.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        'recherche les boutons correspondant à la recherche
                        For Each ctrl2 In Panel1.Controls

                            'donne le nom du triangle violet pour comparer son placement
                            If ctrl2.Name = triangle2 Then

                                'si placement bouton violet possible à gauche du premier bouton bleu placé vérifié s'il a la bonne couleur
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'donne le chiffre à positionner à gauche du "1"
                                    couleur_triangle()

                                    'teste s'il est en bonne position pour un triangle en gauche du "1"
                                    If triangle10_1.Left - 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then

                                        'vérifie que la couleur du chiffre soit bien "violet" ou "vert" pour faire une addition ou multiplication
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'donne la couleur du chiffre à placer
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            'triangle continue sur sa lancée
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            '********************************                                          ********************************
            '******************************** RECHERCHE DES "UNITE" DES "DIZAINE" DE DESSOUS ********************************
            '********************************                                          ********************************
            If trg3 = 1 Then

                'donne le numéro du bouton suivant placé en bas à droite du bouton du triangle1 (couleur vert)
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        'recherche les boutons correspondant à la recherche
                        For Each ctrl3 In Panel1.Controls

                            'donne le nom du triangle vert pour comparer son placement
                            If ctrl3.Name = triangle3 Then

                                'si placement bouton vert possible à droite du premier bouton violet placé vérifié s'il a la bonne couleur
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" 'donne le chiffre à positionner dessous le "1"
                                    couleur_triangle()

                                    'teste s'il est en bonne position pour un triangle dessous le précédent violet
                                    If triangle10_1.Left + 30 = ctrl3.Left And triangle10_1.Top = ctrl3.Top Then

                                        'vérifie que la couleur du chiffre soit bien "rose" ou "vert" pour faire une division ou multiplication
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g" 'donne la couleur du chiffre à placer
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            'triangle continue sur sa lancée
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If

            ' Cette boucle efface tous les nombres si le triangle est replacé d'où il a été déplacé
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    'recherche les boutons correspondant à la recherche
                    For Each ctrl4 In Panel1.Controls

                        ' Same restore rule as in the other branches.
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                'Cette ligne vérifie si le triangle1 est placé sur la position initiale
                                If (triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1") Then

                                    'Le triangle10_1 est réactivé et les positions Left et Top deviennent identiques au triangle10_2
                                    triangle10_1.Enabled = True
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    triangle10_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row 1 here pairs chiffre2h with chiffre1b. Row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                    ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                ElseIf operation = 2 Then

                    ' Same larger-first rule, keeping the difference non-negative.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "-"

                    ' Si l'opération = multiplication (3), l'ordre est alétoire
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "x"

                    ' Si l'opération = division (4), pour éviter d'avoir un reste, le grand chiffre doit toujours être en premier
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                        ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                        ' Si l'opération = multiplication (3), l'ordre est alétoire
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                        ' Si l'opération = division (4), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                        ' Si l'opération = soustraction (2), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"

                        ' Si l'opération = multiplication (3), l'ordre est alétoire
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"

                        ' Si l'opération = division (4), pour éviter d'avoir un resultat < 0, le grand chiffre doit toujours être en premier
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If


        '********************************                                      ********************************
        '******************************** QUAND ON REARRANGE UN TRIANGLE VERT   ********************************
        '********************************                                      ********************************


        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises once per drop that snapped to a first neighbour and got this far.
            ' Every Exit Sub above skips it.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No first neighbour matched in any branch, so the tile returns to triangle10_2's
        ' position. Enabled is not changed because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_1.Top = triangle10_2.Top
            triangle10_1.Left = triangle10_2.Left
        End If

    End Sub


End Class
