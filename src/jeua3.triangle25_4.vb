Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Handles a release of triangle25_4. The piece is tried right of, left of, then below a placed
    ''' triangle, in that order. The first phase that snaps it stops the later ones. Any colour
    ''' mismatch or occupied spot sends it back to triangle25_1's position and leaves before the
    ''' window and the counter.
    ''' </summary>
    Private Sub triangle25_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_4.MouseUpEvent
        ' The right button swaps the visible piece for triangle25_5. The placement logic below does
        ' not run for triangle25_4.
        If e.button = 2 Then
            triangle25_4.Visible = False
            triangle25_5.Visible = True
            triangle25_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; other buttons leave it as it was.
        If e.button = 1 Then
            Me._mouseDown = False
        End If
        'on efface les valeurs de selectionnées par un clic'
        trg1 = 0
        ' All nine flags are cleared on every release, so a previous drop cannot leave a row
        ' filled.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The dragged piece's own side numbers are reassigned on every release. Any value given to
        ' chiffre1g, chiffre1d or chiffre1h before this point is overwritten.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 9
        'compteur de colonne'
        For a = 1 To 61
            ' Only the odd suffixes 1, 3 and 5 are searched as neighbours, so triangle25_4 and the
            ' other even-named pieces are never taken as the triangle being joined.
            For b = 1 To 5 Step 2
                'pour chaque triangle sur la ligne du dessus. de oplonne gauche a colonne centrale, premiere ligne'
                triangle = "triangle" & a & "_" & b
                ' Each name walks the whole of Panel1.Controls, 61 x 3 names per pass. The scan
                ' does not stop at the first match, so a later triangle within tolerance would
                ' move the piece again.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        'la on verifie que le triangle est pas cliquable'
                        If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so for
                            ' triangle12_3 the key is "coul12_3d". A length of 12 is more than the
                            ' longest suffix, "61_5". The test above ignores drops whose top is
                            ' not at least one triangle1_1 height above socle1.Top.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call. The test that follows accepts
                            ' a drop within 10 px either way of the slot 30 px right of the placed
                            ' triangle. For example, with the placed one at Left 100, Top 200, a
                            ' drop at Left 137, Top 205 gives 137 - 130 = 7 and 5, so it is
                            ' accepted and snapped to 130, 200.
                            couleur_triangle()
                            ' comme banalement on ajoute le nombre de triangles qui se sont assemblées en elargissant par rapport a la droite si il est en gauche, pour qu'il se tienne bien on doit le faire avec un tolerance'
                            If triangle25_4.Top - ctrl.Top <= 10 And triangle25_4.Top - ctrl.Top >= -10 And (triangle25_4.Left - (ctrl.Left + 30) <= 10 And triangle25_4.Left - (ctrl.Left + 30) >= -10) Then
                                'ensuite si l'assemblage se fait correctement bien entout cas, on verifie les couleurs lobligeant si elle n'est pas bonne"'
                                If couleur = 3 Or couleur = 4 Then
                                    'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement a droite'
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' On the d side only couleur 3 or 4 is accepted. The value 4
                                    ' is accepted on every side in this handler.
                                    chiffrage()
                                    ' This number is paired with chiffre1g, the side of the
                                    ' dragged piece that now touches it.
                                    chiffre2d = chiffred
                                    'ensuite on tranforme le triangle en nombre ,en rendant invisible le triangle le nombre va apparaitre en su le triangle'
                                    triangle25_4.Top = ctrl.Top
                                    triangle25_4.Left = ctrl.Left + 30
                                    ' Disabled is what marks a piece as placed. Every scan here
                                    ' only joins or blocks against disabled triangles, so from now
                                    ' on this piece counts as a neighbour for later drops.
                                    triangle25_4.Enabled = False
                                    ' trg1 chooses phase one for the window and keeps the second
                                    ' and third placement phases from running.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle25_1's
                                    ' position. The handler leaves before the window and the
                                    ' counter, so a wrong colour never counts.
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                        'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
                    End If
                Next
            Next
        Next
        'juste en dessous deuxieme compteur qui liste la deuxieme ligne'
        If trg1 = 1 Then
            ' This scan runs after the snap, so it uses exact equality. The right neighbour must
            ' sit exactly 30 px further right at the same Top.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            'la on verifie que le triangle est pas cliquable'
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' comme tout a lheure avec calcul , on verifie que le triangle est bien accoler au premier en additionnant la largeur dun triangle'
                                If triangle25_4.Left + 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                    'ensuite on verifie que la couleur du triangle similaire a la couleur du triangle'
                                    If couleur = 2 Or couleur = 4 Then
                                        'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement a gauche'
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' The neighbour's g side is accepted only with couleur 2
                                        ' or 4. Its number is later paired with chiffre1d.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1 'partie vers la droite du triangle a calculer'
                                    Else
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        ' A mismatch with a second neighbour cancels the whole
                                        ' drop, even when the first neighbour matched. trg1 stays
                                        ' 1, but the window never opens and the counter is not
                                        ' raised.
                                        triangle25_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                                'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            ' The piece above must be exactly 53 px higher at the same Left. Its b side needs
            ' couleur 1 or 4 and is paired with chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            'la on verifie que le triangle est pas cliquable'
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' comme tout a lheure avec calcul , on verifie que le triangle est bien accoler en dessous le triangles en additionnant la hauteur dun triangle'
                                If triangle25_4.Top - 53 = ctrl3.Top And triangle25_4.Left = ctrl3.Left Then
                                    'ensuite on verifie que la couleur du triangle similaire a la couleur du triangle'
                                    If couleur = 1 Or couleur = 4 Then
                                        'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement en haut'
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1 'partie vers le haut du triangle a calculer'
                                    Else
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        triangle25_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                                'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' If a placed even-named triangle already sits at the exact same spot, the drop is undone.
        ' This check runs after the neighbour scans, so the Exit Sub drops any flags set above.
        ' The name test keeps the piece from blocking itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then
                                triangle25_4.Enabled = True
                                triangle25_4.Top = triangle25_1.Top
                                triangle25_4.Left = triangle25_1.Left
                                triangle25_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then 'par exemple on a 4 a gauche et un 9 a droitemodifiable avec chiffre1g et chiffre1d. alors le triangle sur le 9 est le triangle du dessus donc le chiffre de sa droite et le triangle dessous a le 4.
            ' A new calculseul window opens on every successful drop. Nothing in this handler
            ' closes an earlier one.
            Dim calculair As New calculseul
            calculair.Show()
            ' Row one always pairs the first neighbour's touching number with the matching number
            ' of the dragged piece. Rows two and three are filled only when their flag is set. An
            ' operation value outside 1 to 4 sets no operand or sign, but the window is still
            ' shown.
            If operation = 1 Then ' le triangle deplacée est a gauche donc a chaque triangle le genre dorigine est le operateur de resultat sans verification pour laddition possiblement d'autres calculs a modifier
                calculair.chiffre1.Text = chiffre2d
                calculair.chiffre2.Text = chiffre1g
                calculair.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The operand that compares greater goes first so the difference is not negative,
                ' e.g. 9 and 4 give 9 - 4. On a tie the else branch gives the same pair.
                If chiffre2d > chiffre1g Then
                    calculair.chiffre1.Text = chiffre2d
                    calculair.chiffre2.Text = chiffre1g
                Else
                    calculair.chiffre1.Text = chiffre1g
                    calculair.chiffre2.Text = chiffre2d
                End If
                calculair.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) gives 1 or 2 with
                ' equal odds, so the factor order is shuffled, e.g. 4 x 9 or 9 x 4.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculair.chiffre1.Text = chiffre2d
                    calculair.chiffre2.Text = chiffre1g
                Else
                    calculair.chiffre1.Text = chiffre1g
                    calculair.chiffre2.Text = chiffre2d
                End If
                calculair.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' This uses the same ordering as subtraction, so the operand that compares greater
                ' becomes the dividend.
                If chiffre2d > chiffre1g Then
                    calculair.chiffre1.Text = chiffre2d
                    calculair.chiffre2.Text = chiffre1g
                Else
                    calculair.chiffre1.Text = chiffre1g
                    calculair.chiffre2.Text = chiffre2d
                End If
                calculair.signe1.Text = ":"
            End If
            If trd1 = 1 Then 'si la partie droite a un nombre
                If operation = 1 Then ' le triangle deplacée est a gauche donc a chaque triangle le genre dorigine est le operateur de resultat sans verification possibblement d'autres calculs a modifier
                    calculair.chiffre3.Text = chiffre3g
                    calculair.chiffre4.Text = chiffre1d
                    calculair.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculair.chiffre3.Text = chiffre3g
                        calculair.chiffre4.Text = chiffre1d
                    Else
                        calculair.chiffre3.Text = chiffre1d
                        calculair.chiffre4.Text = chiffre3g
                    End If
                    calculair.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculair.chiffre3.Text = chiffre3g
                        calculair.chiffre4.Text = chiffre1d
                    Else
                        calculair.chiffre3.Text = chiffre1d
                        calculair.chiffre4.Text = chiffre3g
                    End If
                    calculair.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculair.chiffre3.Text = chiffre3g
                        calculair.chiffre4.Text = chiffre1d
                    Else
                        calculair.chiffre3.Text = chiffre1d
                        calculair.chiffre4.Text = chiffre3g
                    End If
                    calculair.signe2.Text = ":"
                End If
            End If
            If trh1 = 1 Then 'si la partie haut a un nombre
                If operation = 1 Then ' le nombre venant de la gauche dons on le reformateoperateur de resultat sans verification possibblement d'autres calculs a modifier
                    calculair.chiffre5.Text = chiffre4b
                    calculair.chiffre6.Text = chiffre1h
                    calculair.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculair.chiffre5.Text = chiffre4b
                        calculair.chiffre6.Text = chiffre1h
                    Else
                        calculair.chiffre5.Text = chiffre1h
                        calculair.chiffre6.Text = chiffre4b
                    End If
                    calculair.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculair.chiffre5.Text = chiffre4b
                        calculair.chiffre6.Text = chiffre1h
                    Else
                        calculair.chiffre5.Text = chiffre1h
                        calculair.chiffre6.Text = chiffre4b
                    End If
                    calculair.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculair.chiffre5.Text = chiffre4b
                        calculair.chiffre6.Text = chiffre1h
                    Else
                        calculair.chiffre5.Text = chiffre1h
                        calculair.chiffre6.Text = chiffre4b
                    End If
                    calculair.signe3.Text = ":"
                End If
            End If
            ' An empty row shows "/" and its result box is disabled so it cannot be answered.
            If trd1 = 0 Then 'si la partie droite eest vide on passe donc le calcul dans la partie du haut donc le resultat de la premiere partie plus le nombre du haut'
                calculair.chiffre3.Text = "/"
                calculair.chiffre4.Text = "/"
                calculair.resultat2.Text = "/"
                calculair.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculair.chiffre5.Text = "/"
                calculair.chiffre6.Text = "/"
                calculair.resultat3.Text = "/"
                calculair.resultat3.Enabled = False
            End If
            ' With a single neighbour there is no total to compute, so the total box is disabled
            ' too.
            If trd1 = 0 And trh1 = 0 Then
                calculair.total.Text = "/"
                calculair.total.Enabled = False
            End If
            ' The factor label goes only on rows that hold numbers. With nombrechiffre 5, each
            ' label reads "5 x".
            If chiffremultiple = 1 Then ' on met les x :0,5 si on choisi un chiffre multiple
                calculair.m1.Text = nombrechiffre & " x"
                calculair.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculair.m3.Text = nombrechiffre & " x"
                    calculair.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculair.m5.Text = nombrechiffre & " x"
                    calculair.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Phase two runs only when no join to the right of a placed triangle succeeded. It tries
        ' the piece 30 px to the left of a placed triangle.
        If trg1 = 0 Then
            'vertion de droite de lancien'
            'compteur de colonne'
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    'pour chaque triangle sur la ligne du dessus. de oplonne gauche a colonne centrale, premiere ligne'
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'la on verifie que le triangle est pas cliquable'
                            If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed triangle's g side is read here, since the dragged
                                ' piece now touches it from the left. It is accepted with couleur
                                ' 2 or 4 and paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' comme banalement on ajoute le nombre de triangles qui se sont assemblées en elargissant par rapport a la droite si il est en gauche, pour qu'il se tienne bien on doit le faire avec un tolerance'
                                If triangle25_4.Top - ctrl.Top <= 10 And triangle25_4.Top - ctrl.Top >= -10 And triangle25_4.Left - (ctrl.Left - 30) <= 10 And triangle25_4.Left - (ctrl.Left - 30) >= -10 Then
                                    'ensuite si l'assemblage se fait correctement bien entout cas, on verifie les couleurs lobligeant si elle n'est pas bonne"'
                                    If couleur = 2 Or couleur = 4 Then
                                        'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement a droite'
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        'ensuite on tranforme le triangle en nombre ,en rendant invisible le triangle le nombre va apparaitre en su le triangle'
                                        triangle25_4.Top = ctrl.Top
                                        ' The piece is snapped exactly 30 px left so the
                                        ' exact-offset scans below line up.
                                        triangle25_4.Left = ctrl.Left - 30
                                        triangle25_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                            'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
                        End If
                    Next
                Next
            Next
            'juste en dessous deuxieme compteur qui liste la deuxieme ligne'
            If trg2 = 1 Then
                ' The neighbour exactly 30 px further left gives its d side (couleur 3 or 4),
                ' paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'la on verifie que le triangle est pas cliquable'
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' comme tout a lheure avec calcul , on verifie que le triangle est bien accoler au premier en additionnant la largeur dun triangle'
                                    If triangle25_4.Left - 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                        'ensuite on verifie que la couleur du triangle similaire a la couleur du triangle'
                                        If couleur = 3 Or couleur = 4 Then
                                            'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement a gauche'
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1 'partie vers la droite du triangle a calculer'
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                    'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                ' The piece above again gives its b side, paired with chiffre1h as in phase one.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'la on verifie que le triangle est pas cliquable'
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' comme tout a lheure avec calcul , on verifie que le triangle est bien accoler en dessous le triangles en additionnant la hauteur dun triangle'
                                    If triangle25_4.Top - 53 = ctrl3.Top And triangle25_4.Left = ctrl3.Left Then
                                        'ensuite on verifie que la couleur du triangle similaire a la couleur du triangle'
                                        If couleur = 1 Or couleur = 4 Then
                                            'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement en haut'
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1 'partie vers le haut du triangle a calculer'
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                    'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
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
                                If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then
                                    triangle25_4.Enabled = True
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    triangle25_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then 'par exemple on a 4 a gauche et un 9 a droitemodifiable avec chiffre1g et chiffre1d. alors le triangle sur le 9 est le triangle du dessus donc le chiffre de sa droite et le triangle dessous a le 4.
                Dim calculair As New calculseul
                calculair.Show()
                If operation = 1 Then ' le triangle deplacée est a gauche donc a chaque triangle le genre dorigine est le operateur de resultat sans verification pour laddition possiblement d'autres calculs a modifier
                    calculair.chiffre1.Text = chiffre2g
                    calculair.chiffre2.Text = chiffre1d
                    calculair.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculair.chiffre1.Text = chiffre2g
                        calculair.chiffre2.Text = chiffre1d
                    Else
                        calculair.chiffre1.Text = chiffre1d
                        calculair.chiffre2.Text = chiffre2g
                    End If
                    calculair.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculair.chiffre1.Text = chiffre2g
                        calculair.chiffre2.Text = chiffre1d
                    Else
                        calculair.chiffre1.Text = chiffre1d
                        calculair.chiffre2.Text = chiffre2g
                    End If
                    calculair.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculair.chiffre1.Text = chiffre2g
                        calculair.chiffre2.Text = chiffre1d
                    Else
                        calculair.chiffre1.Text = chiffre1d
                        calculair.chiffre2.Text = chiffre2g
                    End If
                    calculair.signe1.Text = ":"
                End If
                If trd2 = 1 Then 'si la partie droite a un nombre
                    If operation = 1 Then ' le triangle deplacée est a gauche donc a chaque triangle le genre dorigine est le operateur de resultat sans verification que ponctuellement d'autres calculs sont a modifier
                        calculair.chiffre3.Text = chiffre3d
                        calculair.chiffre4.Text = chiffre1g
                        calculair.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculair.chiffre3.Text = chiffre3d
                            calculair.chiffre4.Text = chiffre1g
                        Else
                            calculair.chiffre3.Text = chiffre1g
                            calculair.chiffre4.Text = chiffre3d
                        End If
                        calculair.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculair.chiffre3.Text = chiffre3d
                            calculair.chiffre4.Text = chiffre1g
                        Else
                            calculair.chiffre3.Text = chiffre1g
                            calculair.chiffre4.Text = chiffre3d
                        End If
                        calculair.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculair.chiffre3.Text = chiffre3d
                            calculair.chiffre4.Text = chiffre1g
                        Else
                            calculair.chiffre3.Text = chiffre1g
                            calculair.chiffre4.Text = chiffre3d
                        End If
                        calculair.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then 'si la partie haut a un nombre
                    If operation = 1 Then ' le nombre venant de la gauche dons on le reformateoperateur de resultat sans verification que ponctuellement d'autres calculs sont a modifier
                        calculair.chiffre5.Text = chiffre4b
                        calculair.chiffre6.Text = chiffre1h
                        calculair.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculair.chiffre5.Text = chiffre4b
                            calculair.chiffre6.Text = chiffre1h
                        Else
                            calculair.chiffre5.Text = chiffre1h
                            calculair.chiffre6.Text = chiffre4b
                        End If
                        calculair.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculair.chiffre5.Text = chiffre4b
                            calculair.chiffre6.Text = chiffre1h
                        Else
                            calculair.chiffre5.Text = chiffre1h
                            calculair.chiffre6.Text = chiffre4b
                        End If
                        calculair.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculair.chiffre5.Text = chiffre4b
                            calculair.chiffre6.Text = chiffre1h
                        Else
                            calculair.chiffre5.Text = chiffre1h
                            calculair.chiffre6.Text = chiffre4b
                        End If
                        calculair.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then 'si la partie droite eest vide on passe donc le calcul dans la partie du haut donc le resultat de la premiere partie plus le nombre du haut'
                    calculair.chiffre3.Text = "/"
                    calculair.chiffre4.Text = "/"
                    calculair.resultat2.Text = "/"
                    calculair.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculair.chiffre5.Text = "/"
                    calculair.chiffre6.Text = "/"
                    calculair.resultat3.Text = "/"
                    calculair.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculair.total.Text = "/"
                    calculair.total.Enabled = False
                End If
                If chiffremultiple = 1 Then ' on met les x :0,5 si on choisi un chiffre multiple
                    calculair.m1.Text = nombrechiffre & " x"
                    calculair.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculair.m3.Text = nombrechiffre & " x"
                        calculair.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculair.m5.Text = nombrechiffre & " x"
                        calculair.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Phase three tries the piece directly below a placed triangle. Top must be within 10 px
        ' of ctrl.Top + 53, and Left within 10 px of ctrl.Left. For example, with the placed one
        ' at Top 200, a drop at Top 258 gives 258 - 200 - 53 = 5 and is accepted.
        If trg1 = 0 And trg2 = 0 Then
            'ajoute par la meme ocasion les couleurs et si necessaire les chiffre du triangle oppooser a la flache 
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    'pour chaque triangle sur la ligne du dessus. de oplonne gauche a colonne centrale, premiere ligne'
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'la on verifie que le triangle est pas cliquable'
                            If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed triangle's b side is read here. It is accepted with
                                ' couleur 1 or 4 and paired with chiffre1h.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' comme banalement on ajoute le nombre de triangles qui se sont assemblées en elargissant par rapport a la droite si il est en gauche, pour qu'il se tienne bien on doit le faire avec un tolerance'
                                If triangle25_4.Top - ctrl.Top - 53 <= 10 And triangle25_4.Top - ctrl.Top - 53 >= -10 And (triangle25_4.Left - ctrl.Left <= 10 And triangle25_4.Left - ctrl.Left >= -10) Then
                                    'ensuite si l'assemblage se fait correctement bien entout cas, on verifie les couleurs lobligeant si elle n'est pas bonne"'
                                    If couleur = 1 Or couleur = 4 Then
                                        'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement a droite'
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        'ensuite on tranforme le triangle en nombre ,en rendant invisible le triangle le nombre va apparaitre en su le triangle'
                                        triangle25_4.Top = ctrl.Top + 53
                                        triangle25_4.Left = ctrl.Left
                                        triangle25_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                            'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
                        End If
                    Next
                Next
            Next
            'juste en dessous deuxieme compteur qui liste la deuxieme ligne'
            If trg3 = 1 Then
                ' The left neighbour's d side (couleur 3 or 4) fills row two, paired with
                ' chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'la on verifie que le triangle est pas cliquable'
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' comme tout a lheure avec calcul , on verifie que le triangle est bien accoler au premier en additionnant la largeur dun triangle'
                                    If triangle25_4.Left - 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                        'ensuite on verifie que la couleur du triangle similaire a la couleur du triangle'
                                        If couleur = 3 Or couleur = 4 Then
                                            'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement a gauche'
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1 'partie vers la droite du triangle a calculer'
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                    'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                ' In this phase trh3 marks a neighbour on the right, not above. Its g side
                ' (couleur 2 or 4) fills row three, paired with chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'la on verifie que le triangle est pas cliquable'
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' comme tout a lheure avec calcul , on verifie que le triangle est bien accoler a droite en additionnant la largeur dun triangle'
                                    If triangle25_4.Left + 30 = ctrl3.Left And triangle25_4.Top = ctrl3.Top Then
                                        'ensuite on verifie que la couleur du triangle similaire a la couleur du triangle'
                                        If couleur = 2 Or couleur = 4 Then
                                            'on fait le calcul avec le chiffre du triangle similaire a sa nature ,directement a droite'
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1 'partie vers le haut du triangle a calculer'
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                    'si le triangle est cliquable cela veut dire quil n'y a pas de triangle derriere donc on ne peut pas faire de calcul on invalide donc le triangle'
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
                                If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then
                                    triangle25_4.Enabled = True
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    triangle25_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then 'par exemple on a 4 a gauche et un 9 a droitemodifiable avec chiffre1g et chiffre1d. alors le triangle sur le 9 est le triangle du dessus donc le chiffre de sa droite et le triangle dessous a le 4.
                Dim calculair As New calculseul
                calculair.Show()
                If operation = 1 Then ' le triangle deplacée est a gauche donc a chaque triangle le genre dorigine est le operateur de resultat sans verification que ponctuellement d'autres calculs sont a modifier
                    calculair.chiffre1.Text = chiffre2b
                    calculair.chiffre2.Text = chiffre1h
                    calculair.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculair.chiffre1.Text = chiffre2b
                        calculair.chiffre2.Text = chiffre1h
                    Else
                        calculair.chiffre1.Text = chiffre1h
                        calculair.chiffre2.Text = chiffre2b
                    End If
                    calculair.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculair.chiffre1.Text = chiffre2b
                        calculair.chiffre2.Text = chiffre1h
                    Else
                        calculair.chiffre1.Text = chiffre1h
                        calculair.chiffre2.Text = chiffre2b
                    End If
                    calculair.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculair.chiffre1.Text = chiffre2b
                        calculair.chiffre2.Text = chiffre1h
                    Else
                        calculair.chiffre1.Text = chiffre1h
                        calculair.chiffre2.Text = chiffre2b
                    End If
                    calculair.signe1.Text = ":"
                End If
                If trd3 = 1 Then 'si la partie droite a un nombre
                    If operation = 1 Then ' le triangle deplacée est a gauche donc a chaque triangle le genre dorigine est le operateur de resultat sans verification que ponctuellement d'autres calculs sont a modifier
                        calculair.chiffre3.Text = chiffre3d
                        calculair.chiffre4.Text = chiffre1g
                        calculair.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculair.chiffre3.Text = chiffre3d
                            calculair.chiffre4.Text = chiffre1g
                        Else
                            calculair.chiffre3.Text = chiffre1g
                            calculair.chiffre4.Text = chiffre3d
                        End If
                        calculair.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculair.chiffre3.Text = chiffre3d
                            calculair.chiffre4.Text = chiffre1g
                        Else
                            calculair.chiffre3.Text = chiffre1g
                            calculair.chiffre4.Text = chiffre3d
                        End If
                        calculair.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculair.chiffre3.Text = chiffre3d
                            calculair.chiffre4.Text = chiffre1g
                        Else
                            calculair.chiffre3.Text = chiffre1g
                            calculair.chiffre4.Text = chiffre3d
                        End If
                        calculair.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then 'si la partie haut a un nombre
                    If operation = 1 Then ' le nombre venant de la gauche dons on le reformateoperateur de resultat sans verification que ponctuellement d'autres calculs sont a modifier
                        calculair.chiffre5.Text = chiffre4g
                        calculair.chiffre6.Text = chiffre1d
                        calculair.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculair.chiffre5.Text = chiffre4g
                            calculair.chiffre6.Text = chiffre1d
                        Else
                            calculair.chiffre5.Text = chiffre1d
                            calculair.chiffre6.Text = chiffre4g
                        End If
                        calculair.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculair.chiffre5.Text = chiffre4g
                            calculair.chiffre6.Text = chiffre1d
                        Else
                            calculair.chiffre5.Text = chiffre1d
                            calculair.chiffre6.Text = chiffre4g
                        End If
                        calculair.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculair.chiffre5.Text = chiffre4g
                            calculair.chiffre6.Text = chiffre1d
                        Else
                            calculair.chiffre5.Text = chiffre1d
                            calculair.chiffre6.Text = chiffre4g
                        End If
                        calculair.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then 'si la partie droite eest vide on passe donc le calcul dans la partie du haut donc le resultat de la premiere partie plus le nombre du haut'
                    calculair.chiffre3.Text = "/"
                    calculair.chiffre4.Text = "/"
                    calculair.resultat2.Text = "/"
                    calculair.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculair.chiffre5.Text = "/"
                    calculair.chiffre6.Text = "/"
                    calculair.resultat3.Text = "/"
                    calculair.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculair.total.Text = "/"
                    calculair.total.Enabled = False
                End If
                If chiffremultiple = 1 Then ' on met les x :0,5 si on choisi un chiffre multiple
                    calculair.m1.Text = nombrechiffre & " x"
                    calculair.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculair.m3.Text = nombrechiffre & " x"
                        calculair.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculair.m5.Text = nombrechiffre & " x"
                        calculair.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'si il n'a pas eu de flache le triangle se remet en place et sort de la sub'
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This is reached only when no phase joined the piece. No Exit Sub is needed, since
            ' the counter block below tests the same flags.
            triangle25_4.Top = triangle25_1.Top
            triangle25_4.Left = triangle25_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'donc si il y a deux triangles le compteur sagrandit'
            ' The counter goes up once per successful drop, however many of the one to three sums
            ' the window shows.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
