Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of the dragged piece triangle35_4. It tries three ways to attach it to a
    ''' placed triangle, in a fixed order: a placed piece on its left, then one on its right, then
    ''' one above it. Each later way runs only if every earlier way failed. The first way that
    ''' matches snaps the piece, opens one worksheet and adds one to the counter.
    ''' </summary>
    Private Sub triangle35_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_4.MouseUpEvent
        Dim calculseulhaut3 As calculseul
        Dim calculseulhaut1 As calculseul
        Dim calculseulhaut2 As calculseul

        ' A right click swaps this piece for triangle35_5, and the handler leaves here. None of the
        ' placement logic below runs against triangle35_4's position.
        If e.button = 2 Then
            triangle35_4.Visible = False
            triangle35_5.Visible = True
            triangle35_5.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags record which attachments succeeded for this drop only. trg marks the main
        ' neighbour for each of the three ways, and trd and trh mark that way's extra rows. They
        ' must start at zero because the final return and counter tests read them.
        trg1 = 0
        'triangle droite (d)
        'triangle haute (h)
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own numbers for its left, right and top faces. Every worksheet row pairs
        ' one of them with the touching face of a neighbour.
        chiffre1g = 3 'chiffre de gauche
        chiffre1d = 4 'chiffre de droite (chiffre de droite)
        chiffre1h = 9 'chiffre du haut (haut)
        'initialisation des chiffres

        For a = 1 To 61 'tableau ou on signe du triangle
            ' Only the odd indices 1, 3 and 5 are scanned for neighbours. The even indices 2, 4
            ' and 6 are checked further down, and only for overlap.
            For b = 1 To 5 Step 2 'tableau ou on signe du triangle
                triangle = "triangle" & a & "_" & b 'cherche a localiser le triangle grace a son nom
                ' Each name is found by walking the whole panel, so this scan makes 61 x 3 passes
                ' over Panel1.Controls. If several placed triangles fall inside the window, the
                ' last one scanned wins: its number and position overwrite the earlier ones.
                For Each ctrl In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel
                    If ctrl.Name = triangle Then 'si le nom du triangle est celui que l'on cherche

                        ' Enabled = False is the marker for a placed piece, because pieces are
                        ' disabled once snapped. Only settled triangles therefore count as
                        ' neighbours. The Top test refuses drops lower than one triangle height
                        ' above socle1.
                        If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled), et que l'on est dans la frame

                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' only the index suffix. For "triangle12_3", couleur1 becomes
                            ' "coul12_3d". A length of 12 is longer than any suffix up to "61_5",
                            ' so the whole suffix is always kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"  ' permet de reconnaitre la couleur du triangle placé(couleur de droite en l'ocurence)
                            ' couleur is tested right after this call, so couleur1 has to be
                            ' assigned first, as on the line above.
                            couleur_triangle() 'retourne une variable de couleur 

                            ' Accepts the drop when the piece lies within 10 pixels, on each axis,
                            ' of the slot 30 pixels right of a placed triangle. Example: a placed
                            ' triangle at Left 100, Top 200 and a drop at Left 135, Top 195 give
                            ' offsets 5 and -5. That matches, and the piece snaps to Left 130, Top
                            ' 200.
                            If (triangle35_4.Top - ctrl.Top <= 10) And (triangle35_4.Top - ctrl.Top >= -10) And (triangle35_4.Left - (ctrl.Left + 30) <= 10) And (triangle35_4.Left - (ctrl.Left + 30) >= -10) Then 'permet a peu pres de voir si le triangle est bien a coté

                                If couleur = 3 Or couleur = 4 Then 'si la couleur vaut trois(bleu) ou quatre(jaune) alors c'est une couleur que l'on peut chiffrer
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage() 'retourne une variable de couleur 
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is what lets the neighbour checks
                                    ' below use strict equality instead of a 10 pixel window. If
                                    ' those checks ran before this snap, they would miss
                                    ' neighbours.
                                    triangle35_4.Top = ctrl.Top
                                    triangle35_4.Left = ctrl.Left + 30
                                    ' Disabling the piece also marks it as placed for later drops,
                                    ' since placed pieces are recognised by Enabled = False.
                                    triangle35_4.Enabled = False 'désactivation du triangle (immobilisation pour ne plus qu'il soit déplacable)
                                    trg1 = 1
                                Else
                                    ' A placed neighbour of the wrong colour sends the piece back
                                    ' to the position of triangle35_1. The handler then leaves
                                    ' with no worksheet and no count.
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    Exit Sub
                                End If 'fin si la couleur est constructive
                            End If 'fin si on est bien sur le triangle

                        End If 'fin si il ne peut plus être bougé
                    End If ' (fin si on trouve le triangle)
                Next ' fin d'étroft pour l'ensemble des controls de l'écran
            Next 'fin pour le niveau 2d
        Next ' fin pour le niveau 1d

        If trg1 = 1 Then
            For c = 1 To 61 'tableau ou on signe du triangle
                For d = 1 To 5 Step 2 'tableau ou on signe du triangle
                    triangle2 = "triangle" & c & "_" & d 'cherche a localiser le triangle grace a son nom
                    For Each ctrl2 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel
                        If ctrl2.Name = triangle2 Then 'si le nom du triangle est celui que l'on cherche

                            If ctrl2.Enabled = False Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled)

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle() 'retourne une variable de couleur 

                                ' Exact match: the placed triangle must sit precisely 30 pixels
                                ' right of the snapped piece. Its left face touches the piece,
                                ' hence the "g" suffix.
                                If ((triangle35_4.Left + 30) = ctrl2.Left) And (triangle35_4.Top = ctrl2.Top) Then 'permet de verifier si le triangle est bien a coté

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"  ' permet de reconnaitre la couleur du triangle placé(couleur de gauche en l'ocurence)
                                        chiffrage() 'retourne une variable de couleur 
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap above already disabled the piece, so this
                                        ' refusal re-enables it to make it draggable again.
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        triangle35_4.Enabled = True
                                        Exit Sub ' si la couleur n'est pas constructive
                                    End If 'fin si le triangle est de bonnes couleurs

                                End If 'fin si on a bien trouver le triangle 3 voisin

                            End If 'fin si le triangle non chiffrable est diférent de la couleur placé

                        End If 'fin si ce n'est pas le triangle que l'on cherche
                    Next 'fin pour l'ensemble des controles restant

                Next 'fin pour le niveau 2d
            Next ' fin pour le niveau 1d
        End If 'fin si le triangle de gauche est chiffrable

        ' Runs only after a snap, so the exact 53 pixel offset lines up with the grid.
        If trg1 = 1 Then
            For f = 1 To 61 'tableau ou on signe du triangle
                For g = 1 To 5 Step 2 'tableau ou on signe du triangle
                    triangle3 = "triangle" & f & "_" & g 'cherche a localiser le triangle grace a son nom
                    For Each ctrl3 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel
                        If ctrl3.Name = triangle3 Then 'si le nom du triangle est celui que l'on cherche

                            If ctrl3.Enabled = False Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled)

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle() 'retourne une variable de couleur 

                                ' The neighbour above sits exactly 53 pixels higher in the same
                                ' column. Its bottom face touches the piece, hence the "b" suffix.
                                If ((triangle35_4.Top - 53) = ctrl3.Top) And (triangle35_4.Left = ctrl3.Left) Then 'permet de verifier si le triangle est bien a coté

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage() 'retourne une variable de couleur 
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        triangle35_4.Enabled = True
                                        Exit Sub ' si la couleur n'est pas constructive
                                    End If 'fin si le triangle est de bonnes couleurs

                                End If 'fin si on a bien trouver le triangle 3 voisin

                            End If 'fin si le triangle non chiffrable est diférent de la couleur placé

                        End If 'fin si ce n'est pas le triangle que l'on cherche
                    Next 'fin pour l'ensemble des controles restant

                Next 'fin pour le niveau 2d
            Next ' fin pour le niveau 1d

        End If 'fin si le triangle du haut est chiffrable

        ' Even-indexed triangles are never paired for numbers. This pass only refuses a drop whose
        ' final position exactly matches one of them that is already placed. The name test stops
        ' the piece from refusing itself. The pass runs before the worksheet is built, so a
        ' refused drop opens nothing.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i 'cherche a localiser le triangle grace a son nom

                For Each ctrl4 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel

                    If ctrl4.Name = triangle4 Then 'si le nom du triangle est celui que l'on cherche

                        If ctrl4.Enabled = False Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled)
                            'ici on va devoir activer tout autre triangle qui n'est plus actif sachant qu'en fin de compte l'utilisateur en a placé un dans une case adéquate ou non

                            If (triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle35_4" Then
                                ' Enabled is restored in case the snap disabled the piece. The
                                ' second assignment of Enabled below repeats this one.
                                triangle35_4.Enabled = True
                                triangle35_4.Top = triangle35_1.Top
                                triangle35_4.Left = triangle35_1.Left
                                triangle35_4.Enabled = True
                                Exit Sub
                            End If 'réactive le triangle non chiffrble

                        End If 'fin si le controle a un triangle desactivé sur lui

                    End If 'fin si le triangle du haut est bien celui cherché

                Next 'fin de lstep pour la recherche de l'ensemble des controles présent dans le_panel1
            Next ' fin de la boucle pour le niveau 2f
        Next ' fin de la boucle pour le niveau 1f

        ' Builds one worksheet with up to three rows. Row 1 always pairs the left neighbour's
        ' right number with this piece's left number, 3. Row 2 uses the neighbour on the right,
        ' and row 3 the one above. Rows without a neighbour are filled with "/" further down.
        If trg1 = 1 Then
            'si on a bien le triangle a gauche chiffrable alors on va afficher gérer et chiffrer les opérations
            calculseulhaut3 = New calculseul 'affiche la fiche (opération ouverte)
            calculseulhaut3.Show()
            ' operation picks the sign for every row of the sheet: 1 add, 2 subtract, 3 multiply,
            ' 4 divide. Any other value leaves that row's numbers and sign unset.
            If operation = 1 Then
                calculseulhaut3.chiffre1.Text = chiffre2d
                calculseulhaut3.chiffre2.Text = chiffre1g
                calculseulhaut3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is never negative; for
                ' example 2 and 3 give 3 - 2. Equal numbers take the Else branch, where the order
                ' makes no difference.
                If chiffre2d > chiffre1g Then
                    calculseulhaut3.chiffre1.Text = chiffre2d
                    calculseulhaut3.chiffre2.Text = chiffre1g
                Else
                    calculseulhaut3.chiffre1.Text = chiffre1g
                    calculseulhaut3.chiffre2.Text = chiffre2d
                End If
                calculseulhaut3.signe1.Text = "-"
            ElseIf operation = 3 Then 'effectue la multiplication
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds. This only decides which factor is written first, since the
                ' product is the same either way.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseulhaut3.chiffre1.Text = chiffre2d
                    calculseulhaut3.chiffre2.Text = chiffre1g
                Else
                    calculseulhaut3.chiffre1.Text = chiffre1g
                    calculseulhaut3.chiffre2.Text = chiffre2d
                End If
                calculseulhaut3.signe1.Text = "x"
            ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                ' Division also puts the larger number first, so 3 and 12 give 12 : 3 and the
                ' quotient is at least 1.
                If chiffre2d > chiffre1g Then
                    calculseulhaut3.chiffre1.Text = chiffre2d
                    calculseulhaut3.chiffre2.Text = chiffre1g
                Else
                    calculseulhaut3.chiffre1.Text = chiffre1g
                    calculseulhaut3.chiffre2.Text = chiffre2d
                End If
                calculseulhaut3.signe1.Text = ":"
            End If 'fin si défini sur le signe (multiplication, division, multiplication&division)

            ' Row 2 is filled only when the exact check found a neighbour 30 pixels to the right.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculseulhaut3.chiffre3.Text = chiffre3g
                    calculseulhaut3.chiffre4.Text = chiffre1d
                    calculseulhaut3.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseulhaut3.chiffre3.Text = chiffre3g
                        calculseulhaut3.chiffre4.Text = chiffre1d
                    Else
                        calculseulhaut3.chiffre3.Text = chiffre1d
                        calculseulhaut3.chiffre4.Text = chiffre3g
                    End If

                    calculseulhaut3.signe2.Text = "-"
                ElseIf operation = 3 Then 'effectue la multiplication

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulhaut3.chiffre3.Text = chiffre3g
                        calculseulhaut3.chiffre4.Text = chiffre1d
                    Else
                        calculseulhaut3.chiffre3.Text = chiffre1d
                        calculseulhaut3.chiffre4.Text = chiffre3g
                    End If

                    calculseulhaut3.signe2.Text = "x"
                ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                    If chiffre3g > chiffre1d Then
                        calculseulhaut3.chiffre3.Text = chiffre3g
                        calculseulhaut3.chiffre4.Text = chiffre1d
                    Else
                        calculseulhaut3.chiffre3.Text = chiffre1d
                        calculseulhaut3.chiffre4.Text = chiffre3g
                    End If

                    calculseulhaut3.signe2.Text = ":"

                End If
            End If 'fin si il y a un chiffre dans la partie droite entrée

            If trh1 = 1 Then
                If operation = 1 Then
                    calculseulhaut3.chiffre5.Text = chiffre4b
                    calculseulhaut3.chiffre6.Text = chiffre1h
                    calculseulhaut3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseulhaut3.chiffre5.Text = chiffre4b
                        calculseulhaut3.chiffre6.Text = chiffre1h
                    Else
                        calculseulhaut3.chiffre5.Text = chiffre1h
                        calculseulhaut3.chiffre6.Text = chiffre4b
                    End If
                    calculseulhaut3.signe3.Text = "-"
                ElseIf operation = 3 Then 'effectue la multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulhaut3.chiffre5.Text = chiffre4b
                        calculseulhaut3.chiffre6.Text = chiffre1h
                    Else
                        calculseulhaut3.chiffre5.Text = chiffre1h
                        calculseulhaut3.chiffre6.Text = chiffre4b
                    End If
                    calculseulhaut3.signe3.Text = "x"
                ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                    If chiffre4b > chiffre1h Then
                        calculseulhaut3.chiffre5.Text = chiffre4b
                        calculseulhaut3.chiffre6.Text = chiffre1h
                    Else
                        calculseulhaut3.chiffre5.Text = chiffre1h
                        calculseulhaut3.chiffre6.Text = chiffre4b
                    End If
                    calculseulhaut3.signe3.Text = ":"
                End If
            End If 'fin si le chiffre du haut n'est pas zéro(0)

            ' A row with no neighbour shows "/" everywhere, and its answer box is disabled so it
            ' cannot be filled in.
            If trd1 = 0 Then
                calculseulhaut3.chiffre3.Text = "/"
                calculseulhaut3.chiffre4.Text = "/"
                calculseulhaut3.resultat2.Text = "/"
                calculseulhaut3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseulhaut3.chiffre5.Text = "/"
                calculseulhaut3.chiffre6.Text = "/"
                calculseulhaut3.resultat3.Text = "/"
                calculseulhaut3.resultat3.Enabled = False
            End If
            ' The total box stays open only when at least one of rows 2 and 3 exists. With row 1
            ' alone there is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseulhaut3.total.Text = "/"
                calculseulhaut3.total.Enabled = False
            End If

            ' In multiplier mode each operand gets a prefix; for example nombrechiffre = 2 shows
            ' "2 x" before it. Rows 3 to 6 get the prefix only when their pair exists, so the "/"
            ' rows stay bare.
            If chiffremultiple = 1 Then
                calculseulhaut3.m1.Text = nombrechiffre & " x"
                calculseulhaut3.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseulhaut3.m3.Text = nombrechiffre & " x"
                    calculseulhaut3.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseulhaut3.m5.Text = nombrechiffre & " x"
                    calculseulhaut3.m6.Text = nombrechiffre & " x"
                End If
            End If ' fin si chiffre multiple activé
        End If 'fin si le chiffre a gache n'est pas 0

        ' on recommence pour la droite
        If trg1 = 0 Then
            ' Second way, reached only when no left neighbour matched. It looks for a placed
            ' triangle 30 pixels further right, within the same 10 pixel window, and reads that
            ' triangle's left face.
            For a = 1 To 61 'tableau ou on signe du triangle
                For b = 1 To 5 Step 2 'tableau ou on signe du triangle
                    triangle = "triangle" & a & "_" & b 'cherche a localiser le triangle grace a son nom
                    For Each ctrl In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel
                        If ctrl.Name = triangle Then 'si le nom du triangle est celui que l'on cherche

                            If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled), et que l'on est dans la frame

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"  ' permet de reconnaitre la couleur du triangle placé(couleur de gauche en l'ocurence)
                                couleur_triangle() 'retourne une variable de couleur 

                                ' Example: a placed triangle at Left 100 gives a target slot of
                                ' Left 70. A drop at Left 78 passes with an offset of 8.
                                If ((triangle35_4.Top - ctrl.Top) <= 10) And ((triangle35_4.Top - ctrl.Top) >= -10) And ((triangle35_4.Left - (ctrl.Left - 30)) <= 10) And ((triangle35_4.Left - (ctrl.Left - 30)) >= -10) Then 'permet a peu pres de voir si le triangle est bien a coté

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() 'retourne une variable de couleur 
                                        chiffre2g = chiffreg
                                        triangle35_4.Top = ctrl.Top
                                        triangle35_4.Left = ctrl.Left - 30
                                        triangle35_4.Enabled = False 'désactivation du triangle (immobilisation pour ne plus qu'il soit déplacable)
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                For c = 1 To 61 'tableau ou on signe du triangle
                    For d = 1 To 5 Step 2 'tableau ou on signe du triangle
                        triangle2 = "triangle" & c & "_" & d 'cherche a localiser le triangle grace a son nom
                        For Each ctrl2 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel
                            If ctrl2.Name = triangle2 Then 'si le nom du triangle est celui que l'on cherche

                                If ctrl2.Enabled = False Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled)

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"  ' permet de reconnaitre la couleur du triangle placé(couleur de droite en l'ocurence)
                                    couleur_triangle() 'retourne une variable de couleur 

                                    ' Exact match 30 pixels to the left of the snapped piece. That
                                    ' triangle's right face touches the piece.
                                    If ((triangle35_4.Left - 30) = ctrl2.Left) And (triangle35_4.Top = ctrl2.Top) Then 'permet de verifier si le triangle est bien a coté

                                        If couleur = 3 Or couleur = 4 Then 'si la couleur vaut trois(bleu) ou quatre(jaune) alors c'est une couleur que l'on peut chiffrer
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'retourne une variable de couleur 
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub ' si la couleur n'est pas constructive
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            If trg2 = 1 Then
                For f = 1 To 61 'tableau ou on signe du triangle
                    For g = 1 To 5 Step 2 'tableau ou on signe du triangle
                        triangle3 = "triangle" & f & "_" & g 'cherche a localiser le triangle grace a son nom
                        For Each ctrl3 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel
                            If ctrl3.Name = triangle3 Then 'si le nom du triangle est celui que l'on cherche

                                If ctrl3.Enabled = False Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled)

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle() 'retourne une variable de couleur 

                                    If ((triangle35_4.Top - 53) = ctrl3.Top) And (triangle35_4.Left = ctrl3.Left) Then 'permet de verifier si le triangle est bien a coté

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage() 'retourne une variable de couleur 
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub ' si la couleur n'est pas constructive
                                        End If 'fin si la couleur est bonne

                                    End If 'fin si le triangle est placé a coté du chiffré

                                End If 'fin si il y a un triangle sur la case

                            End If 'fin si le triangle est le bon

                        Next 'fin cherche l'ensemble des control

                    Next 'étroft niveau 2
                Next 'étroft niveau 1
            End If 'fin si un triangle à chiffrer a été placé

            ' Same overlap refusal as in the first way, now at the position reached by the second
            ' way.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i 'cherche a localiser le triangle grace a son nom

                    For Each ctrl4 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel

                        If ctrl4.Name = triangle4 Then 'si le nom du triangle est celui que l'on cherche

                            If ctrl4.Enabled = False Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled)
                                'ici on va devoir activer tout autre triangle qui n'est plus actif sachant qu'en fin de compte l'utilisateur en a placé un dans une case adéquate ou non

                                If (triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle35_4" Then
                                    triangle35_4.Enabled = True
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    triangle35_4.Enabled = True
                                    Exit Sub
                                End If 'réactive le triangle non chiffrble

                            End If 'fin si le controle a un triangle desactivé sur lui

                        End If 'fin si le triangle du haut est bien celui cherché

                    Next 'fin de lstep pour la recherche de l'ensemble des controles présent dans le_panel1
                Next ' fin de la boucle pour le niveau 2f
            Next ' fin de la boucle pour le niveau 1f

            ' Here row 1 pairs the right neighbour's left number with this piece's right number,
            ' 4.
            If trg2 = 1 Then
                'si on a bien le triangle a gauche chiffrable alors on va afficher gérer et chiffrer les opérations
                calculseulhaut1 = New calculseul 'affiche la fiche (opération ouverte)
                calculseulhaut1.Show()
                If operation = 1 Then
                    calculseulhaut1.chiffre1.Text = chiffre2g
                    calculseulhaut1.chiffre2.Text = chiffre1d
                    calculseulhaut1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseulhaut1.chiffre1.Text = chiffre2g
                        calculseulhaut1.chiffre2.Text = chiffre1d
                    Else
                        calculseulhaut1.chiffre1.Text = chiffre1d
                        calculseulhaut1.chiffre2.Text = chiffre2g
                    End If
                    calculseulhaut1.signe1.Text = "-"
                ElseIf operation = 3 Then 'effectue la multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulhaut1.chiffre1.Text = chiffre2g
                        calculseulhaut1.chiffre2.Text = chiffre1d
                    Else
                        calculseulhaut1.chiffre1.Text = chiffre1d
                        calculseulhaut1.chiffre2.Text = chiffre2g
                    End If
                    calculseulhaut1.signe1.Text = "x"
                ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                    If chiffre2g > chiffre1d Then
                        calculseulhaut1.chiffre1.Text = chiffre2g
                        calculseulhaut1.chiffre2.Text = chiffre1d
                    Else
                        calculseulhaut1.chiffre1.Text = chiffre1d
                        calculseulhaut1.chiffre2.Text = chiffre2g
                    End If
                    calculseulhaut1.signe1.Text = ":"
                End If 'fin si défini sur le signe (multiplication, division, multiplication&division)

                If trd2 = 1 Then

                    If operation = 1 Then

                        calculseulhaut1.chiffre3.Text = chiffre3d
                        calculseulhaut1.chiffre4.Text = chiffre1g
                        calculseulhaut1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseulhaut1.chiffre3.Text = chiffre3d
                            calculseulhaut1.chiffre4.Text = chiffre1g
                        Else
                            calculseulhaut1.chiffre3.Text = chiffre1g
                            calculseulhaut1.chiffre4.Text = chiffre3d
                        End If

                        calculseulhaut1.signe2.Text = "-"
                    ElseIf operation = 3 Then 'effectue la multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulhaut1.chiffre3.Text = chiffre3d
                            calculseulhaut1.chiffre4.Text = chiffre1g
                        Else
                            calculseulhaut1.chiffre3.Text = chiffre1g
                            calculseulhaut1.chiffre4.Text = chiffre3d
                        End If

                        calculseulhaut1.signe2.Text = "x"
                    ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                        If chiffre3d > chiffre1g Then
                            calculseulhaut1.chiffre3.Text = chiffre3d
                            calculseulhaut1.chiffre4.Text = chiffre1g
                        Else
                            calculseulhaut1.chiffre3.Text = chiffre1g
                            calculseulhaut1.chiffre4.Text = chiffre3d
                        End If

                        calculseulhaut1.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseulhaut1.chiffre5.Text = chiffre4b
                        calculseulhaut1.chiffre6.Text = chiffre1h
                        calculseulhaut1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseulhaut1.chiffre5.Text = chiffre4b
                            calculseulhaut1.chiffre6.Text = chiffre1h
                        Else
                            calculseulhaut1.chiffre5.Text = chiffre1h
                            calculseulhaut1.chiffre6.Text = chiffre4b
                        End If
                        calculseulhaut1.signe3.Text = "-"
                    ElseIf operation = 3 Then 'effectue la multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulhaut1.chiffre5.Text = chiffre4b
                            calculseulhaut1.chiffre6.Text = chiffre1h
                        Else
                            calculseulhaut1.chiffre5.Text = chiffre1h
                            calculseulhaut1.chiffre6.Text = chiffre4b
                        End If
                        calculseulhaut1.signe3.Text = "x"
                    ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                        If chiffre4b > chiffre1h Then
                            calculseulhaut1.chiffre5.Text = chiffre4b
                            calculseulhaut1.chiffre6.Text = chiffre1h
                        Else
                            calculseulhaut1.chiffre5.Text = chiffre1h
                            calculseulhaut1.chiffre6.Text = chiffre4b
                        End If
                        calculseulhaut1.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    calculseulhaut1.chiffre3.Text = "/"
                    calculseulhaut1.chiffre4.Text = "/"
                    calculseulhaut1.resultat2.Text = "/"
                    calculseulhaut1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseulhaut1.chiffre5.Text = "/"
                    calculseulhaut1.chiffre6.Text = "/"
                    calculseulhaut1.resultat3.Text = "/"
                    calculseulhaut1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseulhaut1.total.Text = "/"
                    calculseulhaut1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseulhaut1.m1.Text = nombrechiffre & " x"
                    calculseulhaut1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseulhaut1.m3.Text = nombrechiffre & " x"
                        calculseulhaut1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseulhaut1.m5.Text = nombrechiffre & " x"
                        calculseulhaut1.m6.Text = nombrechiffre & " x"
                    End If
                End If 'fin si activé le multiplier activé

            End If 'fin si trg2 = 1

        End If 'fin si trie sur la droite

        'on recommence pour le triangle du bas
        If trg1 = 0 And trg2 = 0 Then
            ' Third way, reached only when neither side matched. The piece hangs under a placed
            ' triangle, 53 pixels lower in the same column, and reads that triangle's bottom face.
            For a = 1 To 61 'tableau ou on signe du triangle
                For b = 1 To 5 Step 2 'tableau ou on signe du triangle
                    triangle = "triangle" & a & "_" & b 'cherche a localiser le triangle grace a son nom
                    For Each ctrl In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel
                        If ctrl.Name = triangle Then 'si le nom du triangle est celui que l'on cherche

                            If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled), et que l'on est dans la frame

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle() 'retourne une variable de couleur 

                                ' Example: a placed triangle at Top 100, Left 200 and a drop at
                                ' Top 160, Left 195 give offsets 160 - 100 - 53 = 7 and -5. Both
                                ' are within 10, so the piece snaps to Top 153, Left 200.
                                If ((triangle35_4.Top - ctrl.Top - 53) <= 10) And ((triangle35_4.Top - ctrl.Top - 53) >= -10) And ((triangle35_4.Left - ctrl.Left) <= 10) And ((triangle35_4.Left - ctrl.Left) >= -10) Then 'permet a peu pres de voir si le triangle est bien a coté

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage() 'retourne une variable de couleur 
                                        chiffre2b = chiffreb
                                        triangle35_4.Top = ctrl.Top + 53 'couleur du bas = couleur d'en haut placé + 53 pixels vers le bas (d'ou le +53)
                                        triangle35_4.Left = ctrl.Left
                                        triangle35_4.Enabled = False 'désactivation du triangle (immobilisation pour ne plus qu'il soit déplacable)
                                        trg3 = 1
                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next 'fin cherche l'ensemble des controls
                Next 'fin du niveau 2 de la boucle
            Next ' fin du niveau 1 de la boucle


            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d 'cherche a localiser le triangle grace a son nom
                        For Each ctrl2 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel

                            If ctrl2.Name = triangle2 Then 'si le nom du triangle est celui que l'on cherche

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"  ' permet de reconnaitre la couleur du triangle placé(couleur de droite en l'ocurence)
                                    couleur_triangle() 'retourne une variable de couleur 

                                    ' In this way, row 2 comes from the placed triangle 30 pixels
                                    ' to the left, read from its right face. Row 3 comes from the
                                    ' one 30 pixels to the right, read from its left face. No
                                    ' neighbour above is looked for.
                                    If ((triangle35_4.Left - 30) = ctrl2.Left) And (triangle35_4.Top = ctrl2.Top) Then 'permet de verifier si le triangle est bien a coté

                                        If couleur = 3 Or couleur = 4 Then 'si la couleur vaut trois(bleu) ou quatre(jaune) alors c'est une couleur que l'on peut chiffrer
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'retourne une variable de couleur 
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub ' si la couleur n'est pas constructive
                                        End If 'fin si la couleur est correcte

                                    End If 'fin si le triangle est posé

                                End If 'fin si triangle non chiffrable

                            End If 'fin si triangle adéquat

                        Next 'fin niveau 1
                    Next 'fin niveau 2

                Next 'fin niveau 3

            End If 'fin si on a un triangle chiffrable de placer

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g 'cherche a localiser le triangle grace a son nom
                        For Each ctrl3 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel

                            If ctrl3.Name = triangle3 Then 'si le nom du triangle est celui que l'on cherche

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle() 'retourne une variable de couleur 

                                    ' In this way, row 3's trh flag marks the neighbour on the
                                    ' right, not one above.
                                    If ((triangle35_4.Left + 30) = ctrl3.Left) And (triangle35_4.Top = ctrl3.Top) Then 'permet de verifier si le triangle est bien a coté

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"  ' permet de reconnaitre la couleur du triangle placé(couleur entrée)
                                            chiffrage() 'retourne une variable de couleur 
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub ' si la couleur n'est pas constructive
                                        End If 'fin si la couleur est correcte

                                    End If 'fin si le triangle est posé

                                End If 'fin si triangle non chiffrable

                            End If 'fin si triangle adéquat

                        Next 'fin niveau 1
                    Next 'fin niveau 2

                Next 'fin niveau 3

            End If

            'dernier pas pour appelre sur l'ensemble des triangle appelé réactif.

            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i 'cherche a localiser le triangle grace a son nom

                    For Each ctrl4 In Me.Panel1.Controls 'permet de verifier l'ensemble des contrôles se trouvant dans le panel

                        If ctrl4.Name = triangle4 Then 'si le nom du triangle est celui que l'on cherche

                            If ctrl4.Enabled = False Then 'si le triangle est placé donc qu'il n'est plus actif(Enabled)
                                'ici on va devoir activer tout autre triangle qui n'est plus actif sachant qu'en fin de compte l'utilisateur en a placé un dans une case adéquate ou non

                                If (triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle35_4" Then
                                    triangle35_4.Enabled = True
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    triangle35_4.Enabled = True
                                    Exit Sub
                                End If 'réactive le triangle non chiffrble

                            End If 'fin si le controle a un triangle desactivé sur lui

                        End If 'fin si le triangle du haut est bien celui cherché

                    Next 'fin de lstep pour la recherche de l'ensemble des controles présent dans le_panel1
                Next ' fin de la boucle pour le niveau 2f
            Next ' fin de la boucle pour le niveau 1f

            ' Row 1 pairs the upper triangle's bottom number with this piece's top number, 9.
            If trg3 = 1 Then
                calculseulhaut2 = New calculseul 'affiche la fiche (opération ouverte)
                calculseulhaut2.Show()
                If operation = 1 Then
                    calculseulhaut2.chiffre1.Text = chiffre2b
                    calculseulhaut2.chiffre2.Text = chiffre1h
                    calculseulhaut2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseulhaut2.chiffre1.Text = chiffre2b
                        calculseulhaut2.chiffre2.Text = chiffre1h
                    Else
                        calculseulhaut2.chiffre1.Text = chiffre1h
                        calculseulhaut2.chiffre2.Text = chiffre2b
                    End If
                    calculseulhaut2.signe1.Text = "-"
                ElseIf operation = 3 Then 'effectue la multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulhaut2.chiffre1.Text = chiffre2b
                        calculseulhaut2.chiffre2.Text = chiffre1h
                    Else
                        calculseulhaut2.chiffre1.Text = chiffre1h
                        calculseulhaut2.chiffre2.Text = chiffre2b
                    End If
                    calculseulhaut2.signe1.Text = "x"
                ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                    If chiffre2b > chiffre1h Then
                        calculseulhaut2.chiffre1.Text = chiffre2b
                        calculseulhaut2.chiffre2.Text = chiffre1h
                    Else
                        calculseulhaut2.chiffre1.Text = chiffre1h
                        calculseulhaut2.chiffre2.Text = chiffre2b
                    End If
                    calculseulhaut2.signe1.Text = ":"
                End If 'fin si défini sur le signe (multiplication, division, multiplication&division)

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseulhaut2.chiffre3.Text = chiffre3d
                        calculseulhaut2.chiffre4.Text = chiffre1g
                        calculseulhaut2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulhaut2.chiffre3.Text = chiffre3d
                            calculseulhaut2.chiffre4.Text = chiffre1g
                        Else
                            calculseulhaut2.chiffre3.Text = chiffre1g
                            calculseulhaut2.chiffre4.Text = chiffre3d
                        End If
                        calculseulhaut2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'effectue la multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulhaut2.chiffre3.Text = chiffre3d
                            calculseulhaut2.chiffre4.Text = chiffre1g
                        Else
                            calculseulhaut2.chiffre3.Text = chiffre1g
                            calculseulhaut2.chiffre4.Text = chiffre3d
                        End If
                        calculseulhaut2.signe2.Text = "x"
                    ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                        If chiffre3d > chiffre1g Then
                            calculseulhaut2.chiffre3.Text = chiffre3d
                            calculseulhaut2.chiffre4.Text = chiffre1g
                        Else
                            calculseulhaut2.chiffre3.Text = chiffre1g
                            calculseulhaut2.chiffre4.Text = chiffre3d
                        End If
                        calculseulhaut2.signe2.Text = ":"
                    End If
                End If 'fin si il y a un calcul a droite chiffrable

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseulhaut2.chiffre5.Text = chiffre4g
                        calculseulhaut2.chiffre6.Text = chiffre1d
                        calculseulhaut2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseulhaut2.chiffre5.Text = chiffre4g
                            calculseulhaut2.chiffre6.Text = chiffre1d
                        Else
                            calculseulhaut2.chiffre5.Text = chiffre1d
                            calculseulhaut2.chiffre6.Text = chiffre4g
                        End If
                        calculseulhaut2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'effectue la multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulhaut2.chiffre5.Text = chiffre4g
                            calculseulhaut2.chiffre6.Text = chiffre1d
                        Else
                            calculseulhaut2.chiffre5.Text = chiffre1d
                            calculseulhaut2.chiffre6.Text = chiffre4g
                        End If
                        calculseulhaut2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'si on a la division alors on effectue cette division
                        If chiffre4g > chiffre1d Then
                            calculseulhaut2.chiffre5.Text = chiffre4g
                            calculseulhaut2.chiffre6.Text = chiffre1d
                        Else
                            calculseulhaut2.chiffre5.Text = chiffre1d
                            calculseulhaut2.chiffre6.Text = chiffre4g
                        End If
                        calculseulhaut2.signe3.Text = ":"
                    End If
                End If 'fin si il y a un calcul a gauche chiffrable

                If trd3 = 0 Then
                    calculseulhaut2.chiffre3.Text = "/"
                    calculseulhaut2.chiffre4.Text = "/"
                    calculseulhaut2.resultat2.Text = "/"
                    calculseulhaut2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseulhaut2.chiffre5.Text = "/"
                    calculseulhaut2.chiffre6.Text = "/"
                    calculseulhaut2.resultat3.Text = "/"
                    calculseulhaut2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseulhaut2.total.Text = "/"
                    calculseulhaut2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseulhaut2.m1.Text = nombrechiffre & " x"
                    calculseulhaut2.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseulhaut2.m3.Text = nombrechiffre & " x"
                        calculseulhaut2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseulhaut2.m5.Text = nombrechiffre & " x"
                        calculseulhaut2.m6.Text = nombrechiffre & " x"
                    End If
                End If 'fin si activé le multiplier activé


            End If

        End If 'fin si il y a placé un triangle direction la gauche ou la droite

        ' No way matched, so the piece returns to triangle35_1's position without being counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_4.Top = triangle35_1.Top
            triangle35_4.Left = triangle35_1.Left
        End If

        'pour afficher le compteur de triangle placé
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up once per successful drop, whichever way matched. Every refusal
            ' above leaves with Exit Sub before reaching this line, so refused drops are never
            ' counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
