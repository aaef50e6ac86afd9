Imports System.Math
Imports System.Drawing.Drawing2D


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    Private Sub triangle35_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_6.MouseUpEvent

        'si on effectue un clic droit,le triangle revient à sa place
        If e.button = 2 Then
            ' Right button: this copy is hidden and triangle35_1 is shown again and brought in
            ' front of overlapping controls. The rest of the handler does not run after this block.
            triangle35_6.Visible = False
            triangle35_1.Visible = True
            triangle35_1.BringToFront()
            Exit Sub
        End If

        'si le bouton gauche de la souris est relâché
        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown. A right-button release leaves it as it
            ' was.
            _mouseDown = False
        End If

        'on initialise la variable trg visant à vérifier la présence d'un triangle à gauche
        trg1 = 0
        'on initialise la variable trd visant à vérifier la présence d'un triangle à droite
        trd1 = 0
        'on initialise la variable trh visant à vérifier la présence d'un triangle en haut
        trh1 = 0

        ' All nine flags are cleared before any scan. The window rows, the placeholders and the
        ' counter are decided only from flags set during this drop.
        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge values of this triangle: left edge 4, right edge 9, top edge 3. They are
        ' reassigned on every drop and are always the second operand source paired with a
        ' neighbour's touching edge.
        chiffre1g = 4 'on attribue une valeur de base de 4 au chiffre1g
        chiffre1d = 9 'on attribue une valeur de base de 9 au chiffre1d
        chiffre1h = 3 'on attribue une valeur de base de 3 au chiffre1h


        ' Anchor scan, first of three: is this triangle being dropped to the right of a locked
        ' triangle? Names are built as "triangle" plus 1 to 61 plus an odd suffix (1, 3, 5),
        ' giving 183 names. Each name is compared with every control in Panel1, and names with no
        ' control never match. Only disabled, meaning already locked, controls qualify. The drop
        ' must also sit above socle1 by at least the height of triangle1_1, or this phase anchors
        ' nothing.
        For a = 1 To 61 Step 1 'création d'une boucle "for" avec une variable a allant de 1 à 61 de 1 en 1
            For b = 1 To 5 Step 2 'création d'une boucle "for" avec une variable b allant de 1 à 5 de 2 en 2

                'on s'occupe de vérifier que le triangle ayant été déplacé est à la droite de l'emplacement de base
                triangle = "triangle" & a & "_" & b
                'création d'une boucle For each afin de vérifier chaque triangle
                For Each ctrl In Panel1.Controls
                    'si le nom du control sera égal au triangle ayant été lâché
                    If ctrl.Name = triangle Then
                        'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                        'et en bonne position par rapport au triangle de base
                        If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then
                            'attribution de la valeur "coul"+le nom du triangle+"d" à la variable couleur 1
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            'appel de la procédure couleur_triangle
                            couleur_triangle()

                            'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                            If triangle35_6.Top - ctrl.Top <= 10 And triangle35_6.Top - ctrl.Top >= -10 And triangle35_6.Left - (ctrl.Left + 30) <= 10 And triangle35_6.Left - (ctrl.Left + 30) >= -10 Then


                                'si couleur est égal à 1 ou 4 alors
                                If couleur = 1 Or couleur = 4 Then
                                    'attribution de la valeur "coul"+le nom du triangle+"d" à la variable chiffre1
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    'appel de la procédure chiffrage
                                    chiffrage()

                                    ' chiffrage() is called right after chiffre is set for the
                                    ' same control and edge letter "d". chiffred is copied here
                                    ' before the next chiffrage() call can change it.
                                    chiffre2d = chiffred

                                    'on positionne le triangle ayant été lâché sur la droite 
                                    'de l'emplacement de base (en respectant la disposition en pyramide)
                                    'et à ce moment là on le bloque
                                    triangle35_6.Top = ctrl.Top
                                    ' Snap to exactly 30 pixels right of the locked triangle at
                                    ' the same Top. Later exact-equality checks depend on this
                                    ' grid. Disabling the control locks it and also makes it
                                    ' visible to other triangles' scans as a placed piece.
                                    triangle35_6.Left = ctrl.Left + 30
                                    triangle35_6.Enabled = False

                                    'on donne la valeur 1 à la variable trg afin de dire que le triangle est à droite
                                    trg1 = 1

                                Else
                                    ' The touching edge colours do not match during anchoring. The
                                    ' triangle goes home and the handler ends at once, so the
                                    ' later phases, the window and the counter are all skipped for
                                    ' this drop.
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next
        Next

        'on cherche si un triangle est placé en bas et à droite du triangle en haut 
        If trg1 = 1 Then
            ' Neighbour checks compare exact pixels, with no tolerance. This works only because
            ' the triangle has just been snapped to a locked triangle's Left + 30 and Top. This
            ' check therefore has to run after the anchor snap and never before it.
            For c = 1 To 61 Step 1 'création d'une boucle "for" avec une variable c allant de 1 à 61 de 1 en 1
                For d = 1 To 5 Step 2 'création d'une boucle "for" avec une variable d allant de 1 à 5 de 2 en 2

                    'on s'occupe de vérifier que le triangle ayant été déplacé est à la droite de l'emplacement de base
                    triangle2 = "triangle" & c & "_" & d
                    'création d'une boucle For each afin de vérifier chaque triangle
                    For Each ctrl2 In Panel1.Controls
                        'si le nom du control sera égal au triangle ayant été lâché
                        If ctrl2.Name = triangle2 Then
                            'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                            'et en bonne position par rapport au triangle de base
                            If ctrl2.Enabled = False Then
                                'attribution de la valeur "coul"+le nom du triangle+"g" à la variable couleur 1
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                'appel de la procédure couleur_triangle
                                couleur_triangle()

                                'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                If triangle35_6.Left + 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then


                                    'si couleur est égal à 2 ou 4 alors
                                    If couleur = 2 Or couleur = 4 Then

                                        'attribution de la valeur "coul"+le nom du triangle+"g" à la variable chiffre
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        'appel de la procédure chiffrage
                                        chiffrage()

                                        ' The second neighbour's left edge value is stored for row
                                        ' two of the window. It is paired with this triangle's
                                        ' right-edge value chiffre1d.
                                        chiffre3g = chiffreg

                                        'on donne la valeur 1 à la variable trd afin de dire que le triangle est à gauche
                                        trd1 = 1

                                    Else
                                        ' A second neighbour with a mismatched colour rejects the
                                        ' whole drop, even though the anchor matched. The triangle
                                        ' returns home unlocked.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        ' The anchor step has already disabled the triangle, so it
                                        ' must be re-enabled when sent home. A disabled control
                                        ' receives no mouse events, and without this line it could
                                        ' not be dragged again.
                                        triangle35_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If

        'on cherche si un triangle est placé en bas et à droite du triangle en haut 
        If trg1 = 1 Then
            ' Looks for a locked triangle exactly 53 pixels higher on screen (smaller Top) at the
            ' same Left. Its "b" edge is paired with this triangle's chiffre1h. The 53 pixels
            ' match the vertical offset used when snapping in the third anchor phase.
            For f = 1 To 61 Step 1 'création d'une boucle "for" avec une variable f allant de 1 à 61 de 1 en 1
                For g = 1 To 5 Step 2 'création d'une boucle "for" avec une variable g allant de 1 à 5 de 2 en 2

                    'on s'occupe de vérifier que le triangle ayant été déplacé est à la droite de l'emplacement de base
                    triangle3 = "triangle" & f & "_" & g
                    'création d'une boucle For each afin de vérifier chaque triangle
                    For Each ctrl3 In Panel1.Controls
                        'si le nom du control sera égal au triangle ayant été lâché
                        If ctrl3.Name = triangle3 Then
                            'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                            'et en bonne position par rapport au triangle de base
                            If ctrl3.Enabled = False Then
                                'attribution de la valeur "coul"+le nom du triangle+"b" à la variable couleur 1
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                'appel de la procédure couleur_triangle
                                couleur_triangle()

                                'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                If triangle35_6.Top - 53 = ctrl3.Top And triangle35_6.Left = ctrl3.Left Then

                                    'si couleur est égal à 3 ou 4 alors
                                    If couleur = 3 Or couleur = 4 Then

                                        'attribution de la valeur "coul"+le nom du triangle+"b" à la variable chiffre
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        'appel de la procédure chiffrage
                                        chiffrage()

                                        ' The upper neighbour's bottom value is stored for row
                                        ' three. It is paired with this triangle's top value
                                        ' chiffre1h.
                                        chiffre4b = chiffreb

                                        'on donne la valeur 1 à la variable trh afin de dire que le triangle est en-dessous
                                        trh1 = 1

                                    Else
                                        ' An upper neighbour with a mismatched colour rejects the
                                        ' whole drop in the same way.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        triangle35_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If

        'on effectue l'étape qui permet à la poignée de se verouiller ou de ne pas faire apparaître le plus 
        'si il n'y aucun triangle dans l'enplacement qu'il va occuper
        For h = 1 To 61 Step 1 'création d'une boucle "for" avec une variable h allant de 1 à 61 de 1 en 1
            ' Occupancy check, with even suffixes (2, 4, 6) only. If another locked control
            ' already sits at exactly the snapped position, the triangle returns home re-enabled
            ' and the handler stops. No window opens and the counter is not increased.
            ' triangle35_6 is excluded by name because it is itself disabled after snapping and
            ' would always match its own position.
            For i = 2 To 6 Step 2 'création d'une boucle "for" avec une variable i allant de 2 à 6 de 2 en 2

                'on s'occupe de vérifier que le triangle ayant été déplacé est à la droite de l'emplacement de base
                triangle4 = "triangle" & h & "_" & i
                'création d'une boucle For each afin de vérifier chaque triangle
                For Each ctrl4 In Panel1.Controls
                    'si le nom du control sera égal au triangle ayant été lâché
                    If ctrl4.Name = triangle4 Then
                        'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                        'et en bonne position par rapport au triangle de base
                        If ctrl4.Enabled = False Then
                            'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                            If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                triangle35_6.Enabled = True
                                triangle35_6.Top = triangle35_1.Top
                                triangle35_6.Left = triangle35_1.Left
                                triangle35_6.Enabled = True

                                ' Leaving here skips the window and the counter for an occupied
                                ' slot. The triangle has already been moved home and re-enabled
                                ' just above.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The window opens only when the right anchor succeeded. A failed neighbour check has
        ' already left the Sub before this point.
        If trg1 = 1 Then

            ' Every accepted drop opens its own calculseul instance. This handler does not close
            ' earlier ones.
            Dim calcul As New calculseul
            calcul.Show()

            'le signe entre les chiffres sera "+"
            If operation = 1 Then
                ' The first row pairs the anchor's right edge (chiffre2d) with this triangle's
                ' left edge (chiffre1g), the two edges that touch. Numbers are assigned to Text
                ' and converted to strings implicitly.
                calcul.chiffre1.Text = chiffre2d 'la valeur principale associée au chiffre1 est le triangle court
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

                'le signe entre les chiffres sera "-"
            ElseIf operation = 2 Then
                ' Subtraction always puts the larger number first, so the expected result is never
                ' negative. With 4 and 9 the window shows "9 - 4". When both values are equal the
                ' Else branch is taken, and the order makes no difference.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d 'la valeur principale associée au chiffre1 est le triangle court
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d 'la valeur principale associée au chiffre1 est le triangle court
                End If
                calcul.signe1.Text = "-"


                'le signe entre les chiffres sera "x"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with about equal chance. The result only decides which factor is written
                ' first, because the product is the same either way. Randomize() reseeds from the
                ' system timer before each draw.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d 'la valeur principale associée au chiffre1 est le triangle court
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d 'la valeur principale associée au chiffre1 est le triangle court
                End If

                calcul.signe1.Text = "x"


                'le signe entre les chiffres sera ":"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. With 9 and 3 the window shows "9 :
                ' 3", not "3 : 9". The window receives only the two numbers and the sign; whether
                ' the quotient is whole is not checked here.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d 'la valeur principale associée au chiffre1 est le triangle court
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d 'la valeur principale associée au chiffre1 est le triangle court
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row two is filled only when a right-hand neighbour was accepted. Otherwise it gets
            ' the "/" placeholders further down.
            If trd1 = 1 Then

                'le signe entre les chiffres sera "+"
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g 'la valeur principale associée au triangle à droite est le chiffre du triangle d'en dessous
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                    'le signe entre les chiffres sera "-"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g 'la valeur principale associée au triangle à droite est le chiffre du triangle d'en dessous
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g 'la valeur principale associée au triangle à droite est le chiffre du triangle d'en dessous
                    End If

                    calcul.signe2.Text = "-"

                    'le signe entre les chiffres sera "x"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul.chiffre3.Text = chiffre3g 'la valeur principale associée au triangle à droite est le chiffre du triangle d'en dessous
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g 'la valeur principale associée au triangle à droite est le chiffre du triangle d'en dessous
                    End If
                    calcul.signe2.Text = "x"

                    'le signe entre les chiffres sera ":"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g 'la valeur principale associée au triangle à droite est le chiffre du triangle d'en dessous
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g 'la valeur principale associée au triangle à droite est le chiffre du triangle d'en dessous
                    End If

                    calcul.signe2.Text = ":"
                End If

            End If

            ' Row three is filled only when the upper neighbour was accepted.
            If trh1 = 1 Then

                'le signe entre les chiffres sera "+"
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b 'la valeur principale associée au haut est le chiffre du triangle d'en dessous
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                    'le signe entre les chiffres sera "-"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b 'la valeur principale associée au haut est le chiffre du triangle d'en dessous
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                    'le signe entre les chiffres sera "x"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b 'la valeur principale associée au haut est le chiffre du triangle d'en dessous
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"

                    'le signe entre les chiffres sera ":"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b 'la valeur principale associée au haut est le chiffre du triangle d'en dessous
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If

            End If

            'si il n'y a pas de triangle à droite on fait disparaître les chiffres 3 et 4 ainsi que le résultat 2
            If trd1 = 0 Then
                ' With no second neighbour, row two shows "/" and its result box is disabled, so
                ' nothing is expected there.
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            'si il n'y a pas de triangle en haut on fait disparaître les chiffres 5 et 6 ainsi que le résultat 3
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            'on caache le total si aucun triangle droite et haut sera présent
            If trd1 = 0 And trh1 = 0 Then
                ' The total is disabled only when both extra rows are empty. With at least one
                ' extra neighbour it stays active.
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            'si chiffremultiple vaut 1 alors
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled operand gets a multiplier prefix. For
                ' example, nombrechiffre = 3 shows "3 x" before the number. Rows two and three get
                ' the prefix only when their neighbour exists.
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

        ' Second anchor phase, to the left of a locked triangle. It runs only when the first phase
        ' anchored nothing, so a triangle never snaps twice in one drop. The tolerance is ±10
        ' pixels around (ctrl.Left - 30, ctrl.Top).
        If trg1 = 0 Then
            'on effectue l'étape d'accrochage

            'on s'occupe de vérifier que le triangle ayant été déplacé est à la gauche de l'emplacement de base
            For a = 1 To 61 Step 1 'création d'une boucle "for" avec une variable a allant de 1 à 61 de 1 en 1
                For b = 1 To 5 Step 2 'création d'une boucle "for" avec une variable b allant de 1 à 5 de 2 en 2

                    triangle = "triangle" & a & "_" & b
                    'création d'une boucle For each afin de vérifier chaque triangle
                    For Each ctrl In Panel1.Controls
                        'si le nom du control sera égal au triangle ayant été lâché
                        If ctrl.Name = triangle Then
                            'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                            'et en bonne position par rapport au triangle de base
                            If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then
                                'attribution de la valeur "coul"+le nom du triangle+"g" à la variable couleur 1
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                'appel de la procédure couleur_triangle
                                couleur_triangle()

                                'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                If triangle35_6.Top - ctrl.Top <= 10 And triangle35_6.Top - ctrl.Top >= -10 And triangle35_6.Left - (ctrl.Left - 30) <= 10 And triangle35_6.Left - (ctrl.Left - 30) >= -10 Then

                                    'si couleur est égal à 2 ou 4 alors
                                    If couleur = 2 Or couleur = 4 Then
                                        'attribution de la valeur "coul"+le nom du triangle+"g" à la variable chiffre1
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        'appel de la procédure chiffrage
                                        chiffrage()

                                        ' The anchor's value is taken from its "g" edge here,
                                        ' because this triangle sits to its left.
                                        chiffre2g = chiffreg

                                        'on positionne le triangle ayant été lâché sur la gauche 
                                        'de l'emplacement de base (en respectant la disposition en pyramide)
                                        'et à ce moment là on le bloque
                                        triangle35_6.Top = ctrl.Top
                                        ' Mirror of the right-hand snap: exactly 30 pixels to the
                                        ' left, same Top, then locked.
                                        triangle35_6.Left = ctrl.Left - 30
                                        triangle35_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is only ever set, to 1, in this phase. This
                                        ' handler never sets it back to 0.
                                        gauche = 1
                                    Else
                                        ' An anchor with a mismatched colour on the right side of
                                        ' the drop returns the triangle home and ends the handler.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'on cherche si un triangle est placé en bas et à gauche du triangle en haut 
            If trg2 = 1 Then
                ' After a left snap, the second neighbour is looked for 30 pixels further left.
                ' Its "d" edge must show colour 1 or 4 to be accepted.
                For c = 1 To 61 Step 1 'création d'une boucle "for" avec une variable c allant de 1 à 61 de 1 en 1
                    For d = 1 To 5 Step 2 'création d'une boucle "for" avec une variable d allant de 1 à 5 de 2 en 2

                        triangle2 = "triangle" & c & "_" & d
                        'création d'une boucle For each afin de vérifier chaque triangle
                        For Each ctrl2 In Panel1.Controls
                            'si le nom du control sera égal au triangle ayant été lâché
                            If ctrl2.Name = triangle2 Then
                                'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                                'et en bonne position par rapport au triangle de base
                                If ctrl2.Enabled = False Then
                                    'attribution de la valeur "coul"+le nom du triangle+"d" à la variable couleur 1
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    'appel de la procédure couleur_triangle
                                    couleur_triangle()

                                    'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                    If triangle35_6.Left - 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then

                                        'si couleur est égal à 1 ou 4 alors
                                        If couleur = 1 Or couleur = 4 Then
                                            'attribution de la valeur "coul"+le nom du triangle+"d" à la variable chiffre
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            'appel de la procédure chiffrage
                                            chiffrage()

                                            ' The left neighbour's right-edge value fills row two
                                            ' and is paired with chiffre1g.
                                            chiffre3d = chiffred

                                            'on donne la valeur 1 à la variable trd afin de dire qu'un triangle est accroché
                                            trd2 = 1

                                        Else
                                            ' A left neighbour with a mismatched colour sends the
                                            ' triangle home unlocked and ends the handler.
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            'on cherche si un triangle est placé en dessous du triangle
            If trg2 = 1 Then
                ' After a left snap, a locked triangle 53 pixels higher at the same Left is paired
                ' through its "b" edge. Colour 3 or 4 is required.
                For f = 1 To 61 Step 1 'création d'une boucle "for" avec une variable f allant de 1 à 61 de 1 en 1
                    For g = 1 To 5 Step 2 'création d'une boucle "for" avec une variable g allant de 1 à 5 de 2 en 2

                        triangle3 = "triangle" & f & "_" & g
                        'création d'une boucle For each afin de vérifier chaque triangle
                        For Each ctrl3 In Panel1.Controls
                            'si le nom du control sera égal au triangle ayant été lâché
                            If ctrl3.Name = triangle3 Then
                                'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                                'et en bonne position par rapport au triangle de base
                                If ctrl3.Enabled = False Then
                                    'attribution de la valeur "coul"+le nom du triangle+"b" à la variable couleur 1
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    'appel de la procédure couleur_triangle
                                    couleur_triangle()

                                    'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                    If triangle35_6.Top - 53 = ctrl3.Top And triangle35_6.Left = ctrl3.Left Then


                                        'si couleur est égal à 3 ou 4 alors
                                        If couleur = 3 Or couleur = 4 Then
                                            'attribution de la valeur "coul"+le nom du triangle+"b" à la variable chiffre
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            'appel de la procédure chiffrage
                                            chiffrage()

                                            ' This shares chiffre4b with the right-anchored case.
                                            ' Only one of the two cases runs per drop, so the
                                            ' value is never overwritten within a drop.
                                            chiffre4b = chiffreb

                                            'on donne la valeur 1 à la variable trh afin de dire que le triangle est en-dessous
                                            trh2 = 1

                                        Else
                                            ' An upper neighbour with a mismatched colour after a
                                            ' left snap also rejects the whole drop.
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next

            End If

            'on effectue l'étape qui permet à la poignée de se verouiller ou de ne pas faire apparaître le plus 
            'si il n'y aucun triangle dans l'enplacement qu'il va occuper
            For h = 1 To 61 Step 1 'création d'une boucle "for" avec une variable h allant de 1 à 61 de 1 en 1
                For i = 2 To 6 Step 2 'création d'une boucle "for" avec une variable i allant de 2 à 6 de 2 en 2

                    triangle4 = "triangle" & h & "_" & i
                    'création d'une boucle For each afin de vérifier chaque triangle
                    For Each ctrl4 In Panel1.Controls
                        'si le nom du control sera égal au triangle ayant été lâché
                        If ctrl4.Name = triangle4 Then
                            'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                            'et en bonne position par rapport au triangle de base
                            If ctrl4.Enabled = False Then
                                'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                    triangle35_6.Enabled = True
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    triangle35_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window opens only when the left anchor succeeded. Rows two and three follow trd2
            ' and trh2.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                'le signe entre les chiffres sera "+"
                If operation = 1 Then
                    ' In the left-anchored case the first row pairs the anchor's value chiffre2g
                    ' with this triangle's right-edge value chiffre1d.
                    calcul.chiffre1.Text = chiffre2g 'la valeur principale associée au chiffre1 est le triangle court
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                    'le signe entre les chiffres sera "-"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g 'la valeur principale associée au chiffre1 est le triangle court
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"


                    'le signe entre les chiffres sera "x"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g 'la valeur principale associée au chiffre1 est le triangle court
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "x"

                    'le signe entre les chiffres sera ":"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g 'la valeur principale associée au chiffre1 est le triangle court
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    'le signe entre les chiffres sera "+"
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                        'le signe entre les chiffres sera "-"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                        'le signe entre les chiffres sera "x"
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

                        'le signe entre les chiffres sera ":"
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

                    'le signe entre les chiffres sera "+"
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b 'la valeur principale associée au haut est le chiffre du triangle d'en dessous
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"

                        'le signe entre les chiffres sera "-"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b 'la valeur principale associée au haut est le chiffre du triangle d'en dessous
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"

                        'le signe entre les chiffres sera "x"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b 'la valeur principale associée au haut est le chiffre du triangle d'en dessous
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = "x"

                        'le signe entre les chiffres sera ":"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b 'la valeur principale associée au haut est le chiffre du triangle d'en dessous
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If

                'si il n'y a pas de triangle à droite on fait disparaître les chiffres 3 et 4 ainsi que le résultat 2
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                'si il n'y a pas de triangle en haut on fait disparaître les chiffres 5 et 6 ainsi que le résultat 3
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                'on caache le total si aucun triangle droite et haut sera présent
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                'si chiffremultiple vaut 1 alors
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

        ' Third anchor phase, underneath a locked triangle. It runs only when neither side
        ' anchored. The target is ctrl.Top + 53 at the same Left. For example, with ctrl.Top =
        ' 100, any drop Top from 143 to 163 and a Left within ±10 snaps to Top 153.
        If trg1 = 0 And trg2 = 0 Then
            'on effectue l'étape d'accrochage

            'on s'occupe de vérifier que le triangle ayant été déplacé est en dessous de l'emplacement de base
            For a = 1 To 61 Step 1 'création d'une boucle "for" avec une variable a allant de 1 à 61 de 1 en 1
                For b = 1 To 5 Step 2 'création d'une boucle "for" avec une variable b allant de 1 à 5 de 2 en 2

                    triangle = "triangle" & a & "_" & b
                    'création d'une boucle For each afin de vérifier chaque triangle
                    For Each ctrl In Panel1.Controls
                        'si le nom du control sera égal au triangle ayant été lâché
                        If ctrl.Name = triangle Then
                            'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                            'et en bonne position par rapport au triangle de base
                            If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then
                                'attribution de la valeur "coul"+le nom du triangle+"b" à la variable couleur 1
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                'appel de la procédure couleur_triangle
                                couleur_triangle()

                                'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                If triangle35_6.Top - ctrl.Top - 53 <= 10 And triangle35_6.Top - ctrl.Top - 53 >= -10 And (triangle35_6.Left - ctrl.Left <= 10 And triangle35_6.Left - ctrl.Left >= -10) Then

                                    'si couleur est égal à 3 ou 4 alors
                                    If couleur = 3 Or couleur = 4 Then
                                        'attribution de la valeur "coul"+le nom du triangle+"b" à la variable chiffre1
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        'appel de la procédure chiffrage
                                        chiffrage()

                                        ' chiffreb from the anchor's bottom edge ("b") becomes the
                                        ' first operand. It is later paired with this triangle's
                                        ' top value chiffre1h.
                                        chiffre2b = chiffreb

                                        'on positionne le triangle ayant été lâché en dessous 
                                        'de l'emplacement de base (en respectant la disposition en pyramide)
                                        'et à ce moment là on le bloque
                                        triangle35_6.Top = ctrl.Top + 53
                                        triangle35_6.Left = ctrl.Left
                                        triangle35_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' An anchor with a mismatched colour underneath returns
                                        ' the triangle home and ends the handler.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'on cherche si un triangle est placé à gauche du triangle
            If trg3 = 1 Then
                ' After snapping underneath, a locked triangle 30 pixels to the left at the same
                ' Top is checked on its "d" edge.
                For c = 1 To 61 Step 1 'création d'une boucle "for" avec une variable c allant de 1 à 61 de 1 en 1
                    For d = 1 To 5 Step 2 'création d'une boucle "for" avec une variable d allant de 1 à 5 de 2 en 2

                        triangle2 = "triangle" & c & "_" & d
                        'création d'une boucle For each afin de vérifier chaque triangle
                        For Each ctrl2 In Panel1.Controls
                            'si le nom du control sera égal au triangle ayant été lâché
                            If ctrl2.Name = triangle2 Then
                                'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                                'et en bonne position par rapport au triangle de base
                                If ctrl2.Enabled = False Then
                                    'attribution de la valeur "coul"+le nom du triangle+"d" à la variable couleur 1
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    'appel de la procédure couleur_triangle
                                    couleur_triangle()

                                    'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                    If triangle35_6.Left - 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then


                                        'si couleur est égal à 1 ou 4 alors
                                        If couleur = 1 Or couleur = 4 Then
                                            'attribution de la valeur "coul"+le nom du triangle+"d" à la variable chiffre1
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            'appel de la procédure chiffrage
                                            chiffrage()

                                            ' The left neighbour's "d" value is stored before the
                                            ' right-neighbour scan calls chiffrage() again.
                                            chiffre3d = chiffred

                                            'on donne la valeur 1 à la variable trd afin de dire que le triangle est à gauche
                                            trd3 = 1

                                        Else
                                            ' A left neighbour with a mismatched colour after
                                            ' snapping underneath rejects the drop.
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            'on cherche si un triangle est placé à droite du triangle
            If trg3 = 1 Then
                ' After snapping underneath, a locked triangle 30 pixels to the right at the same
                ' Top is checked on its "g" edge.
                For f = 1 To 61 Step 1 'création d'une boucle "for" avec une variable f allant de 1 à 61 de 1 en 1
                    For g = 1 To 5 Step 2 'création d'une boucle "for" avec une variable g allant de 1 à 5 de 2 en 2

                        triangle3 = "triangle" & f & "_" & g
                        'création d'une boucle For each afin de vérifier chaque triangle
                        For Each ctrl3 In Panel1.Controls
                            'si le nom du control sera égal au triangle ayant été lâché
                            If ctrl3.Name = triangle3 Then
                                'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                                'et en bonne position par rapport au triangle de base
                                If ctrl3.Enabled = False Then
                                    'attribution de la valeur "coul"+le nom du triangle+"g" à la variable couleur 1
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    'appel de la procédure couleur_triangle
                                    couleur_triangle()

                                    'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                    If triangle35_6.Left + 30 = ctrl3.Left And triangle35_6.Top = ctrl3.Top Then

                                        'si couleur est égal à 2 ou 4 alors
                                        If couleur = 2 Or couleur = 4 Then
                                            'attribution de la valeur "coul"+le nom du triangle+"g" à la variable chiffre
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            'appel de la procédure chiffrage
                                            chiffrage()

                                            ' The right neighbour's "g" value goes to chiffre4g,
                                            ' which is used only in the underneath case.
                                            chiffre4g = chiffreg

                                            'on donne la valeur 1 à la variable trh afin de dire que le triangle est à droite
                                            trh3 = 1

                                        Else
                                            ' A right neighbour with a mismatched colour after
                                            ' snapping underneath rejects the drop.
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            'on effectue l'étape qui permet à la poignée de se verouiller ou de ne pas faire apparaître le plus 
            'si il n'y aucun triangle dans l'enplacement qu'il va occuper
            For h = 1 To 61 Step 1 'création d'une boucle "for" avec une variable h allant de 1 à 61 de 1 en 1
                For i = 2 To 6 Step 2 'création d'une boucle "for" avec une variable i allant de 2 à 6 de 2 en 2

                    triangle4 = "triangle" & h & "_" & i
                    'création d'une boucle For each afin de vérifier chaque triangle
                    For Each ctrl4 In Panel1.Controls
                        'si le nom du control sera égal au triangle ayant été lâché
                        If ctrl4.Name = triangle4 Then
                            'création d'une boucle if afin de vérifier si le triangle appelé en ctrl sera invisible
                            'et en bonne position par rapport au triangle de base
                            If ctrl4.Enabled = False Then
                                'création d'une boucle if afin de vérifier si le control sera de position top ou left identique
                                If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                    triangle35_6.Enabled = True
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    triangle35_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window opens only when the underneath anchor succeeded. Rows two and three
            ' follow trd3 and trh3.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                'le signe entre les chiffres sera "+"
                If operation = 1 Then
                    ' In the underneath-anchored case the first row pairs the anchor's bottom
                    ' value chiffre2b with this triangle's top value chiffre1h.
                    calcul.chiffre1.Text = chiffre2b 'la valeur principale associée au chiffre1 est le triangle court
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                    'le signe entre les chiffres sera "-"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b 'la valeur principale associée au chiffre1 est le triangle court
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"

                    'le signe entre les chiffres sera "x"
                ElseIf operation = 3 Then

                    ' This is the same random ordering of the two factors as in the other
                    ' multiplication rows.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b 'la valeur principale associée au chiffre1 est le triangle court
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "x"

                    'le signe entre les chiffres sera ":"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b 'la valeur principale associée au chiffre1 est le triangle court
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If


                ' Row two in the underneath case holds the left-hand neighbour found at Left - 30,
                ' paired with this triangle's left-edge value chiffre1g.
                If trd3 = 1 Then

                    'le signe entre les chiffres sera "+"
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                        'le signe entre les chiffres sera "-"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                        'le signe entre les chiffres sera "x"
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

                        'le signe entre les chiffres sera ":"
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

                    'le signe entre les chiffres sera "+"
                    If operation = 1 Then
                        ' In the underneath case row three holds the right-hand neighbour, whose
                        ' left edge (chiffre4g) is paired with chiffre1d, not a vertical pair.
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                        'le signe entre les chiffres sera "-"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"

                        'le signe entre les chiffres sera "x"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = "x"

                        'le signe entre les chiffres sera ":"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If

                'si il n'y a pas de triangle à droite on fait disparaître les chiffres 3 et 4 ainsi que le résultat 2
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                'si il n'y a pas de triangle en haut on fait disparaître les chiffres 5 et 6 ainsi que le résultat 3
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                'on caache le total si aucun triangle droite et haut sera présent
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                'si chiffremultiple vaut 1 alors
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

        ' No phase anchored, so the triangle returns to the position of triangle35_1. Enabled is
        ' untouched here, because no anchor step disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_6.Top = triangle35_1.Top
            triangle35_6.Left = triangle35_1.Left
        End If

        ' The counter rises once per drop, and only when one of the three phases anchored. Every
        ' rejection path ends the Sub earlier, so a rejected drop never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            'la valeur de compteur va augmenter
            compteurtriangle += 1
            ' The label is refreshed from the running total, converted implicitly to text.
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
