Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Evaluates a drop of triangle58_4 on the grid. It snaps the triangle to the right of,
    ''' left of or below a placed triangle, then looks for two further neighbours. It undoes the
    ''' drop on a wrong colour or an occupied spot, and otherwise opens a calculseul window with
    ''' one exercise row per neighbour found.
    ''' </summary>
    Private Sub triangle58_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_4.MouseUpEvent
        Dim calculseule As calculseul
        Dim calculseulp As calculseul
        Dim calculseulb As calculseul


        ' Button 2 is the right button: it swaps this triangle for triangle58_5 and brings
        ' that one to the front. The rest of the handler does not run on triangle58_4 afterwards.
        If e.button = 2 Then
            triangle58_4.Visible = False
            triangle58_5.Visible = True
            triangle58_5.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button; clearing _mouseDown ends the drag.
        If e.button = 1 Then
            _mouseDown = False

        End If


        ' These flags are not declared in this handler, so they are cleared on every drop;
        ' each case below then starts from nothing found. trg marks the first snap, and trd
        ' and trh the two extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers of this triangle, keyed g, d and h, set again on every drop. Each
        ' exercise row pairs one of them with a number read from a grid triangle.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 1

        '' cas1
        For a = 1 To 61
            ' Only odd suffixes (1, 3, 5) are scanned as neighbours. Even suffixes are only
            ' checked later, for occupying the same spot.
            For b = 1 To 5 Step 2

                ' For each of the 183 generated names the whole of Panel1.Controls is walked;
                ' a name that matches no control is simply skipped.
                triangle = "triangle" & a & "_" & b
                '' triangle en haut à gauche
                For Each ctrl In Panel1.Controls
                    ' Only disabled controls count, and only while the drop lies above socle1
                    ' by more than one triangle1_1 height. Example: socle1.Top = 400 and
                    ' triangle1_1.Height = 53 require a Top below 347.
                    If ctrl.Name = triangle Then
                        '' si le triangle actif est le triangle de la grille flash,
                        '' ET, si le triangle actif est en haut de la grille tabliss' (si non, couleur = 0)
                        If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid is 1-based and "triangle" has 8 characters, so starting at 9
                            ' keeps only the suffix; a length of 12 just takes whatever
                            ' remains. Example: "triangle12_3" gives "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" '' déclare la couleur du triangle
                            ' couleur is read right after this call. couleur1 must be set
                            ' first, and the call must stay before the colour test.
                            couleur_triangle()
                            '' la méthode couleur_triangle() est chargée des déclarations
                            If triangle58_4.Top - ctrl.Top <= 10 And triangle58_4.Top - ctrl.Top >= -10 And triangle58_4.Left - (ctrl.Left + 30) <= 10 And triangle58_4.Left - (ctrl.Left + 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then                    '' si la couleur est en diagonale
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" '' déclare le triangle à chiffrer
                                    chiffrage()                                   '' appel la méthode
                                    '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                    chiffre2d = chiffred '' modification triangle2 => 2d
                                    ' The snap must happen before the neighbour scans below.
                                    ' They compare triangle58_4 by exact equality (Left + 30,
                                    ' Top - 53), so against the raw drop position they would
                                    ' miss every neighbour.
                                    triangle58_4.Top = ctrl.Top                     '' déplacement du triangle actif à la position du triangle de la grille flash 
                                    triangle58_4.Left = ctrl.Left + 30                     '' déplacement à droite du triangle actif à la position du triangle de la grille flash + décalage horizontal (30)
                                    ' Placed triangles are recognised only by Enabled = False,
                                    ' and every grid scan in this handler ignores enabled
                                    ' controls. This line is what makes the dropped triangle
                                    ' count as placed for later drops.
                                    triangle58_4.Enabled = False                    '' l'état du triangle est changé, il est maintenant inactif
                                    trg1 = 1
                                Else
                                    '' revient à sa position de départ si la couleur n'est pas la bonne (modif le "left" pour triangle58_4 si changement de triangle de travail)
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    ' Exiting here skips both the window and the counter, so a
                                    ' rejected drop neither opens exercises nor counts as a
                                    ' placed triangle.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ''cas2
        If trg1 = 1 Then
            ' Runs only after a snap, so the exact pixel comparisons line up with grid
            ' positions. This neighbour must sit exactly 30 px further right at the same Top,
            ' read through its g key.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            '' si le triangle actif est à droite du triangle de la grille flash
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" '' déclare la couleur du triangle
                                couleur_triangle()                                '' la méthode couleur_triangle() est chargée des déclarations
                                '' left +30 car largeur triangle = 30
                                If triangle58_4.Left + 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
                                    ' Any colour code other than 1 to 4 cancels the whole
                                    ' placement. The already snapped triangle goes back to the
                                    ' start and no window is opened.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then '' si la couleur est bonne
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" '' déclare le triangle à chiffrer
                                        chiffrage()           '' appel la méthode
                                        chiffre3g = chiffreg '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                        trd1 = 1
                                    Else
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        ' Re-enabled here because the first scan disabled it
                                        ' when it snapped. The first-level rejections return
                                        ' before any snap, so they leave Enabled as it was.
                                        triangle58_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '''cas3

        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" '' déclare la couleur du triangle
                                couleur_triangle()                               '' la méthode couleur_triangle() est chargée des déclarations
                                ' The upper neighbour must sit exactly 53 px higher in the
                                ' same column. Example: triangle58_4 snapped at Top 153
                                ' matches a triangle at Top 100.
                                If triangle58_4.Top - 53 = ctrl3.Top And triangle58_4.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then                      '' si la couleur est bonne
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" '' déclare le triangle à chiffrer
                                        chiffrage()                                         '' appel la méthode
                                        ' chiffre4b is also written by the left-hand case.
                                        ' Only one of the two blocks runs per drop, so their
                                        ' values never mix.
                                        chiffre4b = chiffreb '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                        trh1 = 1
                                    Else
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        triangle58_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check: a disabled even-suffix triangle at exactly the same Top and Left
        ' undoes the drop. It also runs when no snap happened, and then compares the unsnapped
        ' drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The inner loop reaches the name "triangle58_4" itself when h is
                            ' 58 and i is 4. Once snapped, that control is disabled and sits
                            ' at its own position, so without this name test every successful
                            ' drop would send itself back to the start.
                            If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                triangle58_4.Enabled = True
                                ''  revient à sa position de départ 
                                triangle58_4.Top = triangle58_1.Top
                                triangle58_4.Left = triangle58_1.Left
                                triangle58_4.Enabled = True            '' réactive son état
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' Every accepted drop creates and shows a new calculseul window; windows from earlier
        ' drops are left as they are.
        If trg1 = 1 Then
            calculseule = New calculseul '' transférer les chiffres dans le formulaire calcul
            calculseule.Show()
            ' operation picks the operator for all three rows. A value outside 1 to 4 writes
            ' no numbers and no sign into the row.
            If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                calculseule.chiffre1.Text = chiffre2d '' placement des chiffres en cas d'addition
                calculseule.chiffre2.Text = chiffre1g
                calculseule.signe1.Text = "+" '' signal visuel du signe
            ElseIf operation = 2 Then '' condition de calcul en fonction de la couleur centrale
                ' The larger number goes first so the difference is never negative; when both
                ' are equal the order makes no difference. Example: chiffre2d = 3 and
                ' chiffre1g = 8 show "8 - 3".
                If chiffre2d > chiffre1g Then '' placement des chiffres en cas de soustraction
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = "-" '' signal visuel du signe
            ElseIf operation = 3 Then '' condition de calcul en fonction de la couleur centrale
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives only 1 or 2,
                ' each with even odds.
                mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                If mul = 1 Then         '' placement des chiffres en cas de multiplication
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = "x" '' signal visuel du signe
            ElseIf operation = 4 Then '' condition de calcul en fonction de la couleur centrale
                ' Same ordering as for subtraction, so the first number is never smaller than
                ' the second. Example: 3 and 8 show "8 : 3".
                If chiffre2d > chiffre1g Then '' placement des chiffres en cas de division
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = ":" '' signal visuel du signe
            End If

            ''---- vérification de triangle supplémentaire -------''
            If trd1 = 1 Then '' si trd1 = 1, donc le triangle voisin a bien été trouvé dans la grille
                ' The second row pairs chiffre3g, from the neighbour's g key, with this
                ' triangle's chiffre1d.
                If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                    calculseule.chiffre3.Text = chiffre3g  '' placement des chiffres en cas d'addition
                    calculseule.chiffre4.Text = chiffre1d
                    calculseule.signe2.Text = "+" '' signal visuel du signe
                ElseIf operation = 2 Then  '' condition de calcul en fonction de la couleur centrale
                    If chiffre3g > chiffre1d Then '' placement des chiffres en cas de soustraction
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = "-" '' signal visuel du signe
                ElseIf operation = 3 Then        '' condition de calcul en fonction de la couleur centrale
                    Randomize()
                    mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                    If mul = 1 Then      '' placement des chiffres en cas de multiplication
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = "x" '' signal visuel du signe
                ElseIf operation = 4 Then        '' condition de calcul en fonction de la couleur centrale
                    If chiffre3g > chiffre1d Then '' placement des chiffres en cas de division
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = ":" '' signal visuel du signe
                End If
            End If
            ' ----------------------------------------------------''
            ''---- vérification de triangle supplémentaire -------''

            If trh1 = 1 Then '' si trh1 = 1, donc le triangle voisin a bien été trouvé dans la grille
                ' The third row pairs chiffre4b, from the upper neighbour's b key, with this
                ' triangle's chiffre1h.
                If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                    calculseule.chiffre5.Text = chiffre4b  '' placement des chiffres en cas d'addition
                    calculseule.chiffre6.Text = chiffre1h
                    calculseule.signe3.Text = "+"
                ElseIf operation = 2 Then  '' condition de calcul en fonction de la couleur centrale
                    If chiffre4b > chiffre1h Then '' placement des chiffres en cas de soustraction
                        calculseule.chiffre5.Text = chiffre4b
                        calculseule.chiffre6.Text = chiffre1h
                    Else
                        calculseule.chiffre5.Text = chiffre1h
                        calculseule.chiffre6.Text = chiffre4b
                    End If
                    calculseule.signe3.Text = "-"
                ElseIf operation = 3 Then       '' condition de calcul en fonction de la couleur centrale
                    Randomize()
                    mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                    If mul = 1 Then      '' placement des chiffres en cas de multiplication
                        calculseule.chiffre5.Text = chiffre4b
                        calculseule.chiffre6.Text = chiffre1h
                    Else
                        calculseule.chiffre5.Text = chiffre1h
                        calculseule.chiffre6.Text = chiffre4b
                    End If
                    calculseule.signe3.Text = "x"
                ElseIf operation = 4 Then        '' condition de calcul en fonction de la couleur centrale
                    If chiffre4b > chiffre1h Then '' placement des chiffres en cas de division
                        calculseule.chiffre5.Text = chiffre4b
                        calculseule.chiffre6.Text = chiffre1h
                    Else
                        calculseule.chiffre5.Text = chiffre1h
                        calculseule.chiffre6.Text = chiffre4b
                    End If
                    calculseule.signe3.Text = ":"
                End If
            End If
            ' mise de "/" si triangle = 0
            If trd1 = 0 Then

                ' A missing neighbour fills its row with "/" and disables the answer box, so
                ' no answer can be typed for that row.
                calculseule.chiffre3.Text = "/"
                calculseule.chiffre4.Text = "/"
                calculseule.resultat2.Text = "/"
                calculseule.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseule.chiffre5.Text = "/"
                calculseule.chiffre6.Text = "/"
                calculseule.resultat3.Text = "/"
                calculseule.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                ' The total is disabled only when both extra rows are missing; if at least one
                ' is present it stays open.
                calculseule.total.Text = "/"
                calculseule.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row gets nombrechiffre followed by " x"
            ' as a prefix; for example, nombrechiffre 3 gives "3 x". Rows two and three get it
            ' only if their neighbour was found.
            If chiffremultiple = 1 Then
                calculseule.m1.Text = nombrechiffre & " x"
                calculseule.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseule.m3.Text = nombrechiffre & " x"
                    calculseule.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseule.m5.Text = nombrechiffre & " x"
                    calculseule.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '''fin du cas1

        '' cas4
        If trg1 = 0 Then
            ' Tried only when nothing snapped to the right. The right-hand case therefore has
            ' priority over this one, and this one over the lower case.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    '' triangle en haut à gauche
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            '' si le triangle actif est le triangle de la grille flash,
                            '' ET, si le triangle actif est en haut de la grille tabliss' (si non, couleur = 0)
                            If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                                ' Here triangle58_4 lands to the left of ctrl, so ctrl's g key
                                ' is read and the 10 px tolerance is centred on ctrl.Left -
                                ' 30. Example: ctrl at Left 200 accepts Left 160 to 180 and
                                ' snaps to 170.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" '' déclare la couleur du triangle
                                couleur_triangle()   '' la méthode couleur_triangle() est chargée des déclarations
                                ''-30 car largeur de triangle = 30 px
                                If triangle58_4.Top - ctrl.Top <= 10 And triangle58_4.Top - ctrl.Top >= -10 And triangle58_4.Left - (ctrl.Left - 30) <= 10 And triangle58_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then                    '' si la couleur est bonne
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" '' déclare le triangle à chiffrer
                                        chiffrage()                                   '' appel la méthode
                                        '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                        chiffre2g = chiffreg  '' triangle2 => 2g
                                        triangle58_4.Top = ctrl.Top                     '' déplacement du triangle actif à la position du triangle de la grille flash 
                                        triangle58_4.Left = ctrl.Left - 30                     '' déplacement à gauche du triangle actif à la position du triangle de la grille flash - décalage horizontal (30)
                                        triangle58_4.Enabled = False                    '' l'état du triangle est changé, il est maintenant inactif

                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-hand snap.
                                        gauche = 1

                                    Else
                                        '' revient à sa position de départ si la couleur n'est pas la bonne (modif le "left" pour triangle58_4 si changement de triangle de travail)
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: exactly 30 px further left at the same Top, read through
            ' its d key.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                '' si le triangle actif est à droite du triangle de la grille flash
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"  '' déclare la couleur du triangle
                                    couleur_triangle()                                '' la méthode couleur_triangle() est chargée des déclarations
                                    '' left -30 car largeur triangle = 30
                                    If triangle58_4.Left - 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then '' si la couleur est bonne
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" '' déclare le triangle à chiffrer
                                            chiffrage()           '' appel la méthode
                                            chiffre3d = chiffred '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                            trd2 = 1
                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''cas3

            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" '' déclare la couleur du triangle
                                    couleur_triangle()                               '' la méthode couleur_triangle() est chargée des déclarations
                                    ' The upper neighbour again sits 53 px higher in the same
                                    ' column.
                                    If triangle58_4.Top - 53 = ctrl3.Top And triangle58_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then                      '' si la couleur est bonne
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" '' déclare le triangle à chiffrer
                                            chiffrage()                                         '' appel la méthode
                                            chiffre4b = chiffreb '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                            trh2 = 1
                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as in the right-hand case, now against the snapped left
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                    triangle58_4.Enabled = True
                                    ''  revient à sa position de départ 
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    triangle58_4.Enabled = True            '' réactive son état
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg2 = 1 Then
                calculseulp = New calculseul '' transférer les chiffres dans le formulaire calcul
                calculseulp.Show()
                If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                    ' Pairings for the left-hand snap: chiffre2g with chiffre1d, the left
                    ' neighbour's chiffre3d with chiffre1g, and the upper neighbour's
                    ' chiffre4b with chiffre1h.
                    calculseulp.chiffre1.Text = chiffre2g '' placement des chiffres en cas d'addition
                    calculseulp.chiffre2.Text = chiffre1d
                    calculseulp.signe1.Text = "+" '' signal visuel du signe
                ElseIf operation = 2 Then '' condition de calcul en fonction de la couleur centrale
                    If chiffre2g > chiffre1d Then '' placement des chiffres en cas de soustraction
                        calculseulp.chiffre1.Text = chiffre2g
                        calculseulp.chiffre2.Text = chiffre1d
                    Else
                        calculseulp.chiffre1.Text = chiffre1d
                        calculseulp.chiffre2.Text = chiffre2g
                    End If
                    calculseulp.signe1.Text = "-" '' signal visuel du signe
                ElseIf operation = 3 Then '' condition de calcul en fonction de la couleur centrale
                    Randomize()
                    mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                    If mul = 1 Then '' placement des chiffres en cas de multiplication
                        calculseulp.chiffre1.Text = chiffre2g
                        calculseulp.chiffre2.Text = chiffre1d
                    Else
                        calculseulp.chiffre1.Text = chiffre1d
                        calculseulp.chiffre2.Text = chiffre2g
                    End If
                    calculseulp.signe1.Text = "x" '' signal visuel du signe
                ElseIf operation = 4 Then '' condition de calcul en fonction de la couleur centrale
                    If chiffre2g > chiffre1d Then '' placement des chiffres en cas de division
                        calculseulp.chiffre1.Text = chiffre2g
                        calculseulp.chiffre2.Text = chiffre1d
                    Else
                        calculseulp.chiffre1.Text = chiffre1d
                        calculseulp.chiffre2.Text = chiffre2g
                    End If
                    calculseulp.signe1.Text = ":" '' signal visuel du signe
                End If

                ''---- vérification de triangle supplémentaire -------''
                If trd2 = 1 Then '' si trd2 = 1, donc le triangle voisin a bien été trouvé dans la grille
                    If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                        calculseulp.chiffre3.Text = chiffre3d  '' placement des chiffres en cas d'addition
                        calculseulp.chiffre4.Text = chiffre1g
                        calculseulp.signe2.Text = "+" '' signal visuel du signe
                    ElseIf operation = 2 Then  '' condition de calcul en fonction de la couleur centrale
                        If chiffre3d > chiffre1g Then '' placement des chiffres en cas de soustraction
                            calculseulp.chiffre3.Text = chiffre3d
                            calculseulp.chiffre4.Text = chiffre1g
                        Else
                            calculseulp.chiffre3.Text = chiffre1g
                            calculseulp.chiffre4.Text = chiffre3d
                        End If
                        calculseulp.signe2.Text = "-" '' signal visuel du signe
                    ElseIf operation = 3 Then        '' condition de calcul en fonction de la couleur centrale
                        Randomize()
                        mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                        If mul = 1 Then      '' placement des chiffres en cas de multiplication
                            calculseulp.chiffre3.Text = chiffre3d
                            calculseulp.chiffre4.Text = chiffre1g
                        Else
                            calculseulp.chiffre3.Text = chiffre1g
                            calculseulp.chiffre4.Text = chiffre3d
                        End If
                        calculseulp.signe2.Text = "x" '' signal visuel du signe
                    ElseIf operation = 4 Then        '' condition de calcul en fonction de la couleur centrale
                        If chiffre3d > chiffre1g Then '' placement des chiffres en cas de division
                            calculseulp.chiffre3.Text = chiffre3d
                            calculseulp.chiffre4.Text = chiffre1g
                        Else
                            calculseulp.chiffre3.Text = chiffre1g
                            calculseulp.chiffre4.Text = chiffre3d
                        End If
                        calculseulp.signe2.Text = ":" '' signal visuel du signe
                    End If
                End If
                ' ----------------------------------------------------''
                ''---- vérification de triangle supplémentaire -------''

                If trh2 = 1 Then '' si trh2 = 1, donc le triangle voisin a bien été trouvé dans la grille
                    If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                        calculseulp.chiffre5.Text = chiffre4b  '' placement des chiffres en cas d'addition
                        calculseulp.chiffre6.Text = chiffre1h
                        calculseulp.signe3.Text = "+"
                    ElseIf operation = 2 Then  '' condition de calcul en fonction de la couleur centrale
                        If chiffre4b > chiffre1h Then '' placement des chiffres en cas de soustraction
                            calculseulp.chiffre5.Text = chiffre4b
                            calculseulp.chiffre6.Text = chiffre1h
                        Else
                            calculseulp.chiffre5.Text = chiffre1h
                            calculseulp.chiffre6.Text = chiffre4b
                        End If
                        calculseulp.signe3.Text = "-"
                    ElseIf operation = 3 Then        '' condition de calcul en fonction de la couleur centrale
                        Randomize()
                        mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                        If mul = 1 Then      '' placement des chiffres en cas de multiplication
                            calculseulp.chiffre5.Text = chiffre4b
                            calculseulp.chiffre6.Text = chiffre1h
                        Else
                            calculseulp.chiffre5.Text = chiffre1h
                            calculseulp.chiffre6.Text = chiffre4b
                        End If
                        calculseulp.signe3.Text = "x"
                    ElseIf operation = 4 Then        '' condition de calcul en fonction de la couleur centrale
                        If chiffre4b > chiffre1h Then '' placement des chiffres en cas de division
                            calculseulp.chiffre5.Text = chiffre4b
                            calculseulp.chiffre6.Text = chiffre1h
                        Else
                            calculseulp.chiffre5.Text = chiffre1h
                            calculseulp.chiffre6.Text = chiffre4b
                        End If
                        calculseulp.signe3.Text = ":"
                    End If
                End If
                ' mise de "/" si triangle = 0
                If trd2 = 0 Then

                    calculseulp.chiffre3.Text = "/"
                    calculseulp.chiffre4.Text = "/"
                    calculseulp.resultat2.Text = "/"
                    calculseulp.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseulp.chiffre5.Text = "/"
                    calculseulp.chiffre6.Text = "/"
                    calculseulp.resultat3.Text = "/"
                    calculseulp.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseulp.total.Text = "/"
                    calculseulp.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseulp.m1.Text = nombrechiffre & " x"
                    calculseulp.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseulp.m3.Text = nombrechiffre & " x"
                        calculseulp.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseulp.m5.Text = nombrechiffre & " x"
                        calculseulp.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' Lower case, tried only when neither side snapped. triangle58_4 goes one row below
        ' ctrl, so ctrl's b key is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    ''  triangle en bas à gauche
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            '' si le triangle actif est le triangle de la grille flash,
                            '' ET, si le triangle actif est en haut de la grille tabliss' (si non, couleur = 0)
                            If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" '' déclare la couleur du triangle
                                couleur_triangle() '' la méthode couleur_triangle() est chargée des déclarations
                                ' The tolerance is 10 px around a spot 53 px below ctrl.
                                ' Example: ctrl at Top 100 accepts a Top of 143 to 163 and
                                ' snaps to 153.
                                If triangle58_4.Top - ctrl.Top - 53 <= 10 And triangle58_4.Top - ctrl.Top - 53 >= -10 And triangle58_4.Left - ctrl.Left <= 10 And triangle58_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"  '' déclare le triangle à chiffrer
                                        chiffrage()
                                        chiffre2b = chiffreb '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                        triangle58_4.Top = ctrl.Top + 53
                                        triangle58_4.Left = ctrl.Left
                                        triangle58_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        '' revient à sa position de départ si la couleur n'est pas la bonne (modif le "left" pour triangle58_4 si changement de triangle de travail)
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                '' si le triangle actif est à droite du triangle de la grille flash
                                If ctrl2.Enabled = False Then
                                    ' Left neighbour of the lower position: exactly 30 px
                                    ' further left at the same Top, read through its d key.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"  '' déclare la couleur du triangle
                                    couleur_triangle()                                '' la méthode couleur_triangle() est chargée des déclarations
                                    '' left -30 car largeur triangle = 30
                                    If triangle58_4.Left - 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then '' si la couleur est bonne
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"  '' déclare le triangle à chiffrer
                                            chiffrage()           '' appel la méthode
                                            chiffre3d = chiffred '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                            trd3 = 1
                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''cas3

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" '' déclare la couleur du triangle
                                    couleur_triangle()    '' la méthode couleur_triangle() est chargée des déclarations
                                    ' Right neighbour of the lower position: exactly 30 px
                                    ' further right at the same Top, read through its g key.
                                    If triangle58_4.Left + 30 = ctrl3.Left And triangle58_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then        '' si la couleur est bonne
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"   '' déclare le triangle à chiffrer
                                            chiffrage()                                         '' appel la méthode
                                            chiffre4g = chiffreg '' attribution de chiffre obtenu par la couleur du triangle à une variable non-évolutive pour conserver la valeur en mémoire
                                            trh3 = 1
                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                    triangle58_4.Enabled = True
                                    ''  revient à sa position de départ 
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    triangle58_4.Enabled = True            '' réactive son état
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg3 = 1 Then
                calculseulb = New calculseul '' transférer les chiffres dans le formulaire calcul
                calculseulb.Show()
                If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                    ' Pairings for the lower snap: chiffre2b with chiffre1h, chiffre3d with
                    ' chiffre1g, and chiffre4g with chiffre1d.
                    calculseulb.chiffre1.Text = chiffre2b '' placement des chiffres en cas d'addition
                    calculseulb.chiffre2.Text = chiffre1h
                    calculseulb.signe1.Text = "+" '' signal visuel du signe
                ElseIf operation = 2 Then '' condition de calcul en fonction de la couleur centrale
                    If chiffre2b > chiffre1h Then '' placement des chiffres en cas de soustraction
                        calculseulb.chiffre1.Text = chiffre2b
                        calculseulb.chiffre2.Text = chiffre1h
                    Else
                        calculseulb.chiffre1.Text = chiffre1h
                        calculseulb.chiffre2.Text = chiffre2b
                    End If
                    calculseulb.signe1.Text = "-" '' signal visuel du signe
                ElseIf operation = 3 Then '' condition de calcul en fonction de la couleur centrale
                    Randomize()
                    mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                    If mul = 1 Then '' placement des chiffres en cas de multiplication
                        calculseulb.chiffre1.Text = chiffre2b
                        calculseulb.chiffre2.Text = chiffre1h
                    Else
                        calculseulb.chiffre1.Text = chiffre1h
                        calculseulb.chiffre2.Text = chiffre2b
                    End If
                    calculseulb.signe1.Text = "x" '' signal visuel du signe
                ElseIf operation = 4 Then '' condition de calcul en fonction de la couleur centrale
                    If chiffre2b > chiffre1h Then '' placement des chiffres en cas de division
                        calculseulb.chiffre1.Text = chiffre2b
                        calculseulb.chiffre2.Text = chiffre1h
                    Else
                        calculseulb.chiffre1.Text = chiffre1h
                        calculseulb.chiffre2.Text = chiffre2b
                    End If
                    calculseulb.signe1.Text = ":" '' signal visuel du signe
                End If
                ''---- vérification de triangle supplémentaire -------''
                If trd3 = 1 Then '' si trd3 = 1, donc le triangle voisin a bien été trouvé dans la grille
                    If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                        calculseulb.chiffre3.Text = chiffre3d  '' placement des chiffres en cas d'addition
                        calculseulb.chiffre4.Text = chiffre1g
                        calculseulb.signe2.Text = "+" '' signal visuel du signe
                    ElseIf operation = 2 Then  '' condition de calcul en fonction de la couleur centrale
                        If chiffre3d > chiffre1g Then '' placement des chiffres en cas de soustraction
                            calculseulb.chiffre3.Text = chiffre3d
                            calculseulb.chiffre4.Text = chiffre1g
                        Else
                            calculseulb.chiffre3.Text = chiffre1g
                            calculseulb.chiffre4.Text = chiffre3d
                        End If
                        calculseulb.signe2.Text = "-" '' signal visuel du signe
                    ElseIf operation = 3 Then        '' condition de calcul en fonction de la couleur centrale
                        Randomize()
                        mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                        If mul = 1 Then      '' placement des chiffres en cas de multiplication
                            calculseulb.chiffre3.Text = chiffre3d
                            calculseulb.chiffre4.Text = chiffre1g
                        Else
                            calculseulb.chiffre3.Text = chiffre1g
                            calculseulb.chiffre4.Text = chiffre3d
                        End If
                        calculseulb.signe2.Text = "x" '' signal visuel du signe
                    ElseIf operation = 4 Then        '' condition de calcul en fonction de la couleur centrale
                        If chiffre3d > chiffre1g Then '' placement des chiffres en cas de division
                            calculseulb.chiffre3.Text = chiffre3d
                            calculseulb.chiffre4.Text = chiffre1g
                        Else
                            calculseulb.chiffre3.Text = chiffre1g
                            calculseulb.chiffre4.Text = chiffre3d
                        End If
                        calculseulb.signe2.Text = ":" '' signal visuel du signe
                    End If
                End If
                ' ----------------------------------------------------''
                ''---- vérification de triangle supplémentaire -------''

                If trh3 = 1 Then '' si trh3 = 1, donc le triangle voisin a bien été trouvé dans la grille
                    If operation = 1 Then  '' condition de calcul en fonction de la couleur centrale
                        calculseulb.chiffre5.Text = chiffre4g  '' placement des chiffres en cas d'addition
                        calculseulb.chiffre6.Text = chiffre1d
                        calculseulb.signe3.Text = "+"
                    ElseIf operation = 2 Then  '' condition de calcul en fonction de la couleur centrale
                        If chiffre4g > chiffre1d Then '' placement des chiffres en cas de soustraction
                            calculseulb.chiffre5.Text = chiffre4g
                            calculseulb.chiffre6.Text = chiffre1d
                        Else
                            calculseulb.chiffre5.Text = chiffre1d
                            calculseulb.chiffre6.Text = chiffre4g
                        End If
                        calculseulb.signe3.Text = "-"
                    ElseIf operation = 3 Then        '' condition de calcul en fonction de la couleur centrale
                        Randomize()
                        mul = Int((2 * Rnd) + 1) '' créer un multiplicateur aléatoire de 1 à 2
                        If mul = 1 Then      '' placement des chiffres en cas de multiplication
                            calculseulb.chiffre5.Text = chiffre4g
                            calculseulb.chiffre6.Text = chiffre1d
                        Else
                            calculseulb.chiffre5.Text = chiffre1d
                            calculseulb.chiffre6.Text = chiffre4g
                        End If
                        calculseulb.signe3.Text = "x"
                    ElseIf operation = 4 Then        '' condition de calcul en fonction de la couleur centrale
                        If chiffre4g > chiffre1d Then '' placement des chiffres en cas de division
                            calculseulb.chiffre5.Text = chiffre4g
                            calculseulb.chiffre6.Text = chiffre1d
                        Else
                            calculseulb.chiffre5.Text = chiffre1d
                            calculseulb.chiffre6.Text = chiffre4g
                        End If
                        calculseulb.signe3.Text = ":"
                    End If
                End If
                ' mise de "/" si triangle = 0
                If trd3 = 0 Then

                    calculseulb.chiffre3.Text = "/"
                    calculseulb.chiffre4.Text = "/"
                    calculseulb.resultat2.Text = "/"
                    calculseulb.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseulb.chiffre5.Text = "/"
                    calculseulb.chiffre6.Text = "/"
                    calculseulb.resultat3.Text = "/"
                    calculseulb.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseulb.total.Text = "/"
                    calculseulb.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseulb.m1.Text = nombrechiffre & " x"
                    calculseulb.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseulb.m3.Text = nombrechiffre & " x"
                        calculseulb.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseulb.m5.Text = nombrechiffre & " x"
                        calculseulb.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No case snapped, so the triangle returns to the start position taken from
        ' triangle58_1.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_4.Top = triangle58_1.Top
            triangle58_4.Left = triangle58_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' Reached only after a snap with no early exit. The counter therefore grows once
            ' per accepted placement, which is also once per opened window.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
