Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Handles the release on triangle54_3. A right click swaps it for triangle54_4. Otherwise the
    ''' code tries three placements: just right of a placed piece, then just left of one, then just
    ''' above one. Each edge that meets a placed piece of an accepted colour becomes a row on a
    ''' calculation sheet. A refused drop goes back to triangle54_2's position.
    ''' </summary>
    Private Sub triangle54_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_3.MouseUpEvent
        'quand on clic sur le clic droit
        If e.button = vbRightButton Then
            ' The right-click branch leaves the handler, so the placement checks below do not run
            ' after the swap.
            triangle54_3.Visible = False
            triangle54_4.Visible = True
            triangle54_4.BringToFront()
            Exit Sub
        End If
        'ceci permet de de déclencher le click que lorsque l'on arrete le clic de la souris
        ' ainsi en maintenant le clic enfonce on peu bouger sur tous les triangles sans aucune erreur
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        ' Every flag is reset on each drop so that neighbours found on an earlier drop never carry
        ' over. trg1, trd1 and trh1 serve the first case, the ones ending in 2 the second case,
        ' and the ones ending in 3 the third.
        trg1 = 0
        trd1 = 0
        trh1 = 0    'c'est un témoin pour dire s'il y a un triangle à droite de l'endroit ou l'on a déposé le triangle
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers. chiffre1g is paired with a piece on its left,
        ' chiffre1d with a piece on its right, and chiffre1b with the piece directly above or
        ' below it.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1b = 3
        ' Pieces are found only by name: rows 1 to 61 and, in this pass, only the suffixes _2, _4
        ' and _6. A control outside that naming is never considered. Each name scans all of
        ' Panel1.Controls, so one pass makes 61 x 3 = 183 full scans.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        'on regarde si le triangle est deja pose (enabled = false) 
                        'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d". The
                            ' last letter picks the edge of the placed piece whose colour is
                            ' looked up: d, g or h.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" '1er triangle couleur du tri4
                            ' couleur is tested right after this call and nothing else assigns it
                            ' in between, so this call is where the colour of the edge named in
                            ' couleur1 has to come from.
                            couleur_triangle()
                            'on teste si le triangle est accroché au bord gauche d'un autre qui est deja pose (enabled = false) 
                            If triangle54_3.Top - ctrl.Top <= 10 And triangle54_3.Top - ctrl.Top >= -10 And triangle54_3.Left - (ctrl.Left + 30) <= 10 And triangle54_3.Left - (ctrl.Left + 30) >= -10 Then
                                'on rentre seulement si la couleur du tri4 est la même que celle du triangle 2
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is built exactly like couleur1, so chiffrage() works
                                    ' on the same edge whose colour was just accepted. The result
                                    ' is read from chiffred for a d edge, chiffreg for g and
                                    ' chiffreh for h.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" '1er triangle couleur du tri4
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The drop only had to land within 10 pixels of ctrl.Left + 30
                                    ' and ctrl.Top. For a placed piece at Left 100, Top 50, a drop
                                    ' at Left 137, Top 45 gives 7 and -5 and snaps here to exactly
                                    ' 130, 50. A drop at Left 141 gives 11 and is not taken.
                                    triangle54_3.Top = ctrl.Top     'on met triangle53.photo
                                    triangle54_3.Left = ctrl.Left + 30     'a l'endroit de triangle_x_y
                                    ' Disabling the piece marks it as placed, because every scan
                                    ' here treats Enabled = False as placed. If the spot turns out
                                    ' to be taken, the occupancy check re-enables it.
                                    triangle54_3.Enabled = False
                                    trg1 = 1  'celà signifie qu'il y a un triangle à gauche
                                Else    'quand on a bien la même couleur
                                    ' A colour code that is not accepted sends the piece back and
                                    ' leaves before any sheet opens or the counter moves. For a d
                                    ' edge, only codes 1 and 4 are accepted.
                                    triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                    triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The piece now sits exactly 30 pixels right of a placed piece. From there, the code looks
        ' for a placed neighbour on its new right side and one in the row below.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            'on regarde si le triangle est deja pose (enabled = false) 
                            'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                            If ctrl2.Enabled = False Then
                                ' Plain equality with Left + 30 works here because the snap has
                                ' already set the position to exact offsets from a placed piece,
                                ' so no 10-pixel margin is used. A g edge is accepted for codes 1
                                ' to 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" '1er triangle couleur du tri4
                                couleur_triangle()
                                'on teste si le triangle est accroché au bord d'un autre qui est deja pose (enabled = false) 
                                If (triangle54_3.Left + 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top) Then
                                    'on rentre seulement si la couleur du tri4 est la même que celle du triangle 3
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" '1er triangle couleur du tri4
                                        chiffrage()
                                        ' chiffre3g is paired with this piece's chiffre1d in row
                                        ' 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1  'celà signifie qu'il y a un traingle à droite
                                    Else    'quand on a bien la même couleur
                                        ' Unlike the first pass, the snap has already disabled the
                                        ' piece here, so it is re-enabled as it goes back and can
                                        ' be dragged again.
                                        triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                        triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                        triangle54_3.Enabled = True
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
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            'on regarde si le triangle est deja pose (enabled = false) 
                            'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                            If ctrl3.Enabled = False Then
                                ' This looks for a placed piece exactly 53 pixels lower at the
                                ' same Left. Its h edge is accepted for codes 3 and 4, and its
                                ' number is paired with chiffre1b in row 3.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" '1er triangle couleur du tri4
                                couleur_triangle()
                                'on teste si le triangle est accroché au bord d'un autre qui est deja pose (enabled = false) 
                                If (triangle54_3.Top + 53 = ctrl3.Top And triangle54_3.Left = ctrl3.Left) Then
                                    'on rentre seulement si la couleur du tri4 est la même que celle du triangle 3
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" '1er triangle couleur du tri4
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else    'quand on a bien la même couleur
                                        triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                        triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                        triangle54_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This check must stay ahead of the sheet and the counter, so a drop onto a taken spot
        ' shows no calculation and is not counted.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i 'pour voir quel est le triangle en dessous du tri4
                'il faut laisser chaque parcours pour faire un element check c'est pour cela qu'on s'arrete quand il n'y a plus rien 
                'et qu'on ne test que les false
                'sinon s'il y a rien au niveau de l'élement check, ça plante
                For Each ctrl4 In Panel1.Controls     'et que je n'avais pas les false, cela plante dans le sens où  
                    If ctrl4.Name = triangle4 Then
                        ' The occupancy check looks only at names ending _1, _3 and _5. If one of
                        ' them is already disabled and sits exactly at the snapped spot, the drop
                        ' is undone. The name test excludes triangle54_3 itself, which has an odd
                        ' suffix and always sits at its own position.
                        If ctrl4.Enabled = False Then
                            'sinon il rentre avec chaque element check car a chaque fois qu'il 
                            'il passe il y trouve le noumero du triangle3, pourtant s'il n'y a rien dans la première case, 
                            'il doit arreter de parcourir les autres triangles.
                            If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then
                                'Dès qu’il y a enabled = false, on s'arrete de parcourir les triangles
                                'on rentre ici quand on passe au dessus d'un triangle qui n'est pas vide
                                triangle54_3.Enabled = True
                                triangle54_3.Top = triangle54_2.Top   'on le replace la ou il était car il n'y a rien a l'endroit du triangle
                                triangle54_3.Left = triangle54_2.Left
                                triangle54_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'si le triangle4 est à gauche du triange 1 et que le triangle 1 est d'une couleur compatible
        If trg1 = 1 Then
            'on met les valeur dans le formulaire calcul
            Dim calcul As New calculseul
            ' A new calculseul opens on every accepted drop. Row 1 is for the edge that made the
            ' snap, row 2 for the second side neighbour, and row 3 for the piece below. Timer2 and
            ' valide = "1" are set as soon as the sheet shows.
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation sets the sign for every row: 1 adds, 2 subtracts, 3 multiplies, 4 divides.
            ' Any other value leaves the numbers and signs of the filled rows untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The greater value is put first so the row reads as a non-negative difference.
                ' With chiffre2d = 4 and chiffre1g = 9 the row shows 9 - 4. On a tie, this piece's
                ' own number comes first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() is in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, and each order of the two
                ' factors comes up about half the time. Randomize reseeds from the system timer
                ' before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater value first, so 9 and 4 show as 9 : 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a second side neighbour was found. It follows the same
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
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
            ' Row 3 pairs chiffre4h from the piece below with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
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
            ' A row with no neighbour shows "/" and its result box is disabled, so only filled
            ' rows can be answered.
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
            ' The total box stays open only when row 2 or row 3 is filled as well as row 1.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand label of a filled row gets nombrechiffre
            ' followed by " x" in front. Rows showing "/" get no prefix.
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


        ' The second case runs only when the piece did not snap right of a placed piece. Here it
        ' must land within 10 pixels of ctrl.Left - 30, just left of a placed piece. That piece's
        ' g edge is read and accepted for codes 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            'on regarde si le triangle est deja pose (enabled = false) 
                            'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" '1er triangle couleur du tri4
                                couleur_triangle()
                                'on teste si le triangle est accroché au bord d'un autre qui est deja pose (enabled = false) 
                                If triangle54_3.Top - ctrl.Top <= 10 And triangle54_3.Top - ctrl.Top >= -10 And triangle54_3.Left - (ctrl.Left - 30) <= 10 And triangle54_3.Left - (ctrl.Left - 30) >= -10 Then
                                    'on rentre seulement si la couleur du tri4 est la même que celle du triangle 2
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" '1er triangle couleur du tri4
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_3.Top = ctrl.Top     'on met triangle53.photo
                                        ' A placed piece at Left 100 takes this one at Left 70.
                                        ' The drop is accepted from Left 60 to 80, with Top within
                                        ' 10 of the placed piece.
                                        triangle54_3.Left = ctrl.Left - 30     'a l'endroit de triangle_x_y
                                        triangle54_3.Enabled = False
                                        trg2 = 1  'celà signifie qu'il y a un triangle à gauche
                                        ' gauche is set only in this case.
                                        gauche = 1  'celà signifie qu'il y a un triangle à gauche
                                    Else    'quand on a bien la même couleur
                                        triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                        triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From the new position, two more neighbours are checked. The piece 30 pixels further
            ' left is matched on its d edge, codes 1 and 4. The piece 53 pixels lower is matched
            ' on its h edge, codes 3 and 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'on regarde si le triangle est deja pose (enabled = false) 
                                'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" '1er triangle couleur du tri4
                                    couleur_triangle()
                                    'on teste si le triangle est accroché au bord d'un autre qui est deja pose (enabled = false) 
                                    If (triangle54_3.Left - 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top) Then
                                        'on rentre seulement si la couleur du tri4 est la même que celle du triangle 3
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" '1er triangle couleur du tri4
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1  'celà signifie qu'il y a un triangle à droite
                                        Else    'quand on a bien la même couleur
                                            triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                            triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                            triangle54_3.Enabled = True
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
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'on regarde si le triangle est deja pose (enabled = false) 
                                'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" '1er triangle couleur du tri4
                                    couleur_triangle()
                                    'on teste si le triangle est accroché au bord d'un autre qui est deja pose (enabled = false) 
                                    If (triangle54_3.Top + 53 = ctrl3.Top And triangle54_3.Left = ctrl3.Left) Then
                                        'on rentre seulement si la couleur du tri4 est la même que celle du triangle 3
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" '1er triangle couleur du tri4
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else    'quand on a bien la même couleur
                                            triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                            triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                            triangle54_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupancy check, run after the left-side snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i 'pour voir quel est le triangle en dessus du tri4
                    'il faut laisser chaque parcours pour faire un element check c'est pour cela qu'on s'arrete quand il n'y a plus rien 
                    'et qu'on ne test que les false
                    'sinon s'il y a rien au niveau de l'élement check, ça plante
                    For Each ctrl4 In Panel1.Controls     'et que je n'avais pas les false, cela plante dans le sens où  
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'sinon il rentre avec chaque element check car a chaque fois qu'il 
                                'il passe il y trouve le noumero du triangle3, pourtant s'il n'y a rien dans la première case, 
                                'il doit arreter de parcourir les autres triangles.
                                If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then
                                    'Dès qu’il y a enabled = false, on s'arrete de parcourir les triangles
                                    'on rentre ici quand on passe au dessus d'un triangle qui n'est pas vide
                                    triangle54_3.Enabled = True
                                    triangle54_3.Top = triangle54_2.Top   'on le replace la ou il était car il n'y a rien a l'endroit du triangle
                                    triangle54_3.Left = triangle54_2.Left
                                    triangle54_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'si le triangle4 est à gauche du triange 1 et que le triangle 1 est d'une couleur compatible
            If trg2 = 1 Then
                'on met les valeur dans le formulaire calcul
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Here row 1 pairs the right neighbour's chiffre2g with this piece's chiffre1d.
                ' Row 2 pairs a left neighbour's chiffre3d with chiffre1g.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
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
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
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
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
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


        ' This third case is tried only when neither side snap happened. The piece must land about
        ' 53 pixels above a placed piece at the same Left. Placed at Top 200, a drop at Top 150
        ' gives 150 - 200 + 53 = 3, which is within 10, and the piece snaps to Top 147.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'on regarde si le triangle est deja pose (enabled = false) 
                            'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed piece below is matched on its h edge, accepted for
                                ' codes 3 and 4. Its number goes into row 1 against chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" '1er triangle couleur du tri4
                                couleur_triangle()
                                'on teste si le triangle est accroché au bord d'un autre qui est deja pose (enabled = false) 
                                If triangle54_3.Top - ctrl.Top + 53 <= 10 And triangle54_3.Top - ctrl.Top + 53 >= -10 And triangle54_3.Left - ctrl.Left <= 10 And triangle54_3.Left - ctrl.Left >= -10 Then
                                    'on rentre seulement si la couleur du tri4 est la même que celle du triangle 2
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" '1er triangle couleur du tri4
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle54_3.Top = ctrl.Top - 53    'on met triangle53.photo
                                        triangle54_3.Left = ctrl.Left     'a l'endroit de triangle_x_y
                                        triangle54_3.Enabled = False
                                        trg3 = 1  'celà signifie qu'il y a un triangle en haut
                                    Else    'quand on a bien la même couleur
                                        triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                        triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After moving up, side neighbours are looked for 30 pixels to the left (d edge, codes
            ' 1 and 4) and 30 pixels to the right (g edge, codes 1 to 4).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'on regarde si le triangle est deja pose (enabled = false) 
                                'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" '1er triangle couleur du tri4
                                    couleur_triangle()
                                    'on teste si le triangle est accroché au bord d'un autre qui est deja pose (enabled = false) 
                                    If (triangle54_3.Left - 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top) Then
                                        'on rentre seulement si la couleur du tri4 est la même que celle du triangle 3
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" '1er triangle couleur du tri4
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1  'celà signifie qu'il y a un triangle à droite
                                        Else    'quand on a bien la même couleur
                                            triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                            triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                            triangle54_3.Enabled = True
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
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'on regarde si le triangle est deja pose (enabled = false) 
                                'ou si c'est une personne qui a decider de ne pas le mettre et qui le glisse vers le haut ( top< socle 1.top - hauteur tri 1)
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" '1er triangle couleur du tri4
                                    couleur_triangle()
                                    'on teste si le triangle est accroché au bord d'un autre qui est deja pose (enabled = false) 
                                    If (triangle54_3.Left + 30 = ctrl3.Left And triangle54_3.Top = ctrl3.Top) Then
                                        'on rentre seulement si la couleur du tri4 est la même que celle du triangle 3
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" '1er triangle couleur du tri4
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1  'celà signifie qu'il y a un triangle à gauche
                                        Else    'quand on a bien la même couleur
                                            triangle54_3.Top = triangle54_2.Top     'si il n'y a pas pas le bon triangle
                                            triangle54_3.Left = triangle54_2.Left   'on le replace la ou il était
                                            triangle54_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same occupancy check, run after the snap above a placed piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i 'pour voir quel est le triangle en dessus du tri4
                    'il faut laisser chaque parcours pour faire un element check c'est pour cela qu'on s'arrete quand il n'y a plus rien 
                    'et qu'on ne test que les false
                    'sinon s'il y a rien au niveau de l'élement check, ça plante
                    For Each ctrl4 In Panel1.Controls     'et que je n'avais pas les false, cela plante dans le sens où  
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'sinon il rentre avec chaque element check car a chaque fois qu'il 
                                'il passe il y trouve le noumero du triangle3, pourtant s'il n'y a rien dans la première case, 
                                'il doit arreter de parcourir les autres triangles.
                                If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then
                                    'Dès qu’il y a enabled = false, on s'arrete de parcourir les triangles
                                    'on rentre ici quand on passe au dessus d'un triangle qui n'est pas vide
                                    triangle54_3.Enabled = True
                                    triangle54_3.Top = triangle54_2.Top   'on le replace la ou il était car il n'y a rien a l'endroit du triangle
                                    triangle54_3.Left = triangle54_2.Left
                                    triangle54_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'si le triangle4 est à gauche du triange 1 et que le triangle 1 est d'une couleur compatible
            If trg3 = 1 Then
                'on met les valeur dans le formulaire calcul
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' In this case, row 1 pairs chiffre2h with chiffre1b.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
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
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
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
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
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


        ' The counter goes up once per drop that snapped, whichever case did it. Refused drops
        ' have already left through Exit Sub and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When nothing snapped in any case, the piece goes back to triangle54_2's position.
        ' Enabled was never cleared on this path, so the piece stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_3.Top = triangle54_2.Top   'on le replace la ou il était car il n'y a rien a l'endroit du triangle
            triangle54_3.Left = triangle54_2.Left
        End If

    End Sub

End Class
