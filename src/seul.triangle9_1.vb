Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of the movable tile. On a left release it tries to snap the tile beside
    ''' a placed, disabled tile whose touching side has a matching colour. It checks the colours of
    ''' the other two sides and refuses an occupied slot. On success it opens the exercise window
    ''' and counts the tile; on any refusal the tile goes back to the position of triangle9_2.
    ''' </summary>
    Private Sub triangle9_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_1.MouseUpEvent
        'création du triangle mobile: on change le triangle fixe quand on clique droit
        If e.button = 2 Then
            ' A right release swaps in triangle9_2 and ends the handler, so the placement search
            ' below does not run after a right release.
            triangle9_1.Visible = False
            triangle9_2.Visible = True
            triangle9_2.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; the other buttons leave it as it was.
        If e.button = 1 Then _mouseDown = False 'def dans le control main donc remis à false quand le bouton est relacher et donc plus active
        ' trg1, trg2 and trg3 record which of the three placement modes snapped the tile. trd and
        ' trh record whether the second and third neighbours were found. All of them must start at
        ' 0, because they alone decide which exercise lines are filled and whether the tile is
        ' counted.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this tile's left (g), right (d) and bottom (b) sides. Each one is the
        ' second operand against the matching side of a neighbour.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 5
'____________________________________________________________
'1 - regarde s'il y a un triangle en dessous à gauche
        'on cherche le nom des triangles disponible
        For a = 1 To 61
            ' Only even suffixes 2, 4 and 6 are scanned as candidate neighbours, giving the names
            ' triangle1_2 to triangle61_6.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                'name of every control have to be compared to the triangle
                For Each ctrl In Panel1.Controls
                    ' Each generated name is compared with every control in Panel1, so a name that
                    ' matches no control is simply skipped.
                    If ctrl.Name = triangle Then 'triangle exist and disabled so it containes a numeral value of the board; invisible so the board is visible
                        ' A disabled tile counts as already placed. Tiles whose top is not at
                        ' least one tile height above socle1 cannot serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then 'rendre dispo uniquement les triangles à gauche dont la ligne n'est pas encore remplit(top<socle1.top-height1.height)
                            ' Mid from character 9 drops the 8 letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. The last letter picks the side: d
                            ' right, g left, h top.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'prend la valeur de chiffrage-_X:" d-g-b-h" pour savoir si ca vient droite,gauche, bas, haut
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the slot 30
                            ' pixels right of the anchor, at the anchor's height. For example,
                            ' anchor Left 100 and drop Left 137 gives 137 - 130 = 7, which is
                            ' inside.
                            If triangle9_1.Top - ctrl.Top <= 10 And triangle9_1.Top - ctrl.Top >= -10 And triangle9_1.Left - (ctrl.Left + 30) <= 10 And triangle9_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur is read after couleur_triangle() has run on couleur1.
                                ' The anchor's right side accepts only colour 2 or 4; in every
                                ' branch, 4 is accepted on any side.
                                If couleur = 2 Or couleur = 4 Then 'couleur du triangle désactivé
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'prend la valeur de chiffrage-_X:" d-g-b-h" pour savoir si ca vient droite,gauche, bas, haut
                                    chiffrage() 'déterminer la valeur du triangle
                                    chiffre2d = chiffred 'valeur de triangle en dessous au moment du déplacement vers la gauche
                                    ' Snapping to the exact grid position is what lets the
                                    ' neighbour tests below use exact equality instead of a
                                    ' tolerance.
                                    triangle9_1.Top = ctrl.Top
                                    triangle9_1.Left = ctrl.Left + 30
                                    ' There is no exit after a match, so a later name in scan
                                    ' order that also lies within tolerance of the new position
                                    ' overrides the anchor value.
                                    triangle9_1.Enabled = False 'desactivation pour Disable triangle9_1 dans le Mousemove
                                    trg1 = 1 'valide le calcul du triangle s'il a trg1=1 il y a un triangle
                                Else
                                    ' A colour clash sends the tile back to triangle9_2 and leaves
                                    ' the handler before any exercise opens or any count is made.
                                    triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui ne va pas
                                    triangle9_1.Left = triangle9_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'if right triangle is present
        If trg1 = 1 Then
            'search for another triangle in the "Panel1" window
            For c = 1 To 61 'sa diminue de 3 à chaque rangé
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The second neighbour must sit exactly 30 pixels to the right at
                                ' the same Top. Its left side g meets this tile's right side,
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'prend la valeur de chiffrage-_X:" d-g-b-h" pour savoir si ca vient droite,gauche, bas, haut
                                couleur_triangle()
                                'Ici on conclue que le triangle activé 'Right) va avec le triangle invisible (gauche)
                                If triangle9_1.Left + 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then
                                    ' The left side of a neighbour accepts only colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then 'couleur du triangle désactivé
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'prend la valeur de chiffrage-_X:" d-g-b-h" pour savoir si ca vient droite,gauche, bas, haut
                                        chiffrage() 'déterminer la valeur du triangle
                                        chiffre3g = chiffreg
                                        trd1 = 1 'le triangle de Droite est ok, il vaut chifreg=chiffre3G
                                    Else 'replace le triangle gauche car la couleur ne va pas ensemble
                                        ' Enabled is restored because the tile was disabled when
                                        ' it snapped, and it must be movable again after it
                                        ' returns.
                                        triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                        triangle9_1.Left = triangle9_2.Left
                                        triangle9_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


'que si trg1 =1 ALORS,search for a third triangle present in the "Panel1" window:
        If trg1 = 1 Then 'on a besoin du triangle central pour voir s'il y a un 3ème triangle
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'lequel parmi les triangles invisibles(disabled)?
                                ' The third neighbour must sit exactly 53 pixels below at the same
                                ' Left. Its top side h meets this tile's bottom side, chiffre1b,
                                ' and accepts only colour 1 or 4.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'prend la valeur de chiffrage-_X:" d-g-b-h" pour savoir si ca vient droite,gauche, bas, haut
                                couleur_triangle()
                                'Ici, on definie par hasard quel triangle on veut dans le sens haut (on a pas le choix ,il n'y a un que haut
                                If triangle9_1.Top + 53 = ctrl3.Top And triangle9_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then 'couleur du triangle activé
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'prend la valeur de chiffrage-_X:" d-g-b-h" pour savoir si ca vient droite,gauche, bas, haut
                                        chiffrage() 'déterminer la valeur du triangle
                                        chiffre4h = chiffreh
                                        trh1 = 1 'triangle haut
                                    Else 'replace le triangle gauche car la couleur ne va pas ensemble
                                        triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                        triangle9_1.Left = triangle9_2.Left
                                        triangle9_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
'-------------------------------------------- Calcul de l'operation le triangle central est actif ------------------------------------------------------
'Ici, on active les autres triangles en position invisible (disabled), on genere les images visibles et on va chercher les nombres des autres triangles

        'Search for a triangle in the Panel1 window
        For h = 1 To 61
            ' Odd suffixes 1, 3 and 5 are the names of tiles already placed on the board. If one
            ' of them is disabled at exactly the snapped position, the slot is taken and the drop
            ' is refused.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                'ctrl4 as A disabled triangle
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        ' triangle9_1 has an odd suffix and is disabled once it has snapped, so it
                        ' has to be excluded by name or it would always find itself.
                        If ctrl4.Enabled = False Then
                            'this is a disabled triangle so we compare his position
                            If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                triangle9_1.Enabled = True
                                triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                triangle9_1.Left = triangle9_2.Left
                                triangle9_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This check runs only after the colour and occupancy tests, so a refused drop opens no
        ' window. Timer2 is started and valide is set to "1" each time a window opens.
        If trg1 = 1 Then 'calcul de l'operation
            Dim i = New calculseul
            i.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Addition always shows the neighbour's number first and this tile's number second.
            If operation = 1 Then i.chiffre1.Text = chiffre2d : i.chiffre2.Text = chiffre1g : i.signe1.Text = "+"
            If operation = 2 Then
                ' Subtraction puts the larger number first so the answer is never negative. For
                ' example, 3 against this tile's 4 is shown as 4 - 3. If both numbers are equal,
                ' the Else branch puts this tile's number first.
                If chiffre2d > chiffre1g Then
                    i.chiffre1.Text = chiffre2d : i.chiffre2.Text = chiffre1g
                Else : i.chiffre1.Text = chiffre1g : i.chiffre2.Text = chiffre2d
                End If
                i.signe1.Text = "-"
            End If
            If operation = 3 Then
                Randomize()
                ' Rnd returns values from 0 up to but not including 1. So 2 * Rnd() + 1 lies in
                ' [1, 3), and Int gives 1 or 2, which picks the operand order at random.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    i.chiffre1.Text = chiffre2d : i.chiffre2.Text = chiffre1g
                Else : i.chiffre1.Text = chiffre1g : i.chiffre2.Text = chiffre2d
                End If
                i.signe1.Text = "x"
            End If
            If operation = 4 Then
                ' Division also puts the larger number first, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then
                    i.chiffre1.Text = chiffre2d : i.chiffre2.Text = chiffre1g
                Else : i.chiffre1.Text = chiffre1g : i.chiffre2.Text = chiffre2d
                End If
                i.signe1.Text = ":"
            End If

            ' The second exercise line is filled only when the second neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then i.chiffre3.Text = chiffre3g : i.chiffre4.Text = chiffre1d : i.signe2.Text = "+"
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        i.chiffre3.Text = chiffre3g : i.chiffre4.Text = chiffre1d
                    Else : i.chiffre3.Text = chiffre1d : i.chiffre4.Text = chiffre3g
                    End If
                    i.signe2.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        i.chiffre3.Text = chiffre3g : i.chiffre4.Text = chiffre1d
                    Else : i.chiffre3.Text = chiffre1d : i.chiffre4.Text = chiffre3g
                    End If
                    i.signe2.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        i.chiffre3.Text = chiffre3g : i.chiffre4.Text = chiffre1d
                    Else : i.chiffre3.Text = chiffre1d : i.chiffre4.Text = chiffre3g
                    End If
                    i.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then
                If operation = 1 Then i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b : i.signe3.Text = "+"
                If operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                    Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                    End If
                    i.signe3.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                    Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                    End If
                    i.signe3.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                    Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                    End If
                    i.signe3.Text = ":"
                End If
            End If

            ' A side with no neighbour shows "/" and its result box is disabled. When neither
            ' extra side matched, the total box is disabled as well.
            If trd1 = 0 Then i.chiffre3.Text = "/" : i.chiffre4.Text = "/" : i.resultat2.Text = "/" : i.resultat2.Enabled = False
            If trh1 = 0 Then i.chiffre5.Text = "/" : i.chiffre6.Text = "/" : i.resultat3.Text = "/" : i.resultat3.Enabled = False
            If trd1 = 0 And trh1 = 0 Then i.total.Text = "/" : i.total.Enabled = False

            ' When chiffremultiple is 1, each operand shown gets a prefix of nombrechiffre
            ' followed by " x".
            If chiffremultiple = 1 Then
                i.m1.Text = nombrechiffre & " x"
                i.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    i.m3.Text = nombrechiffre & " x"
                    i.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    i.m5.Text = nombrechiffre & " x"
                    i.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        
'-----------------------------------avec un triangle placé à droite ________________________________________
'a - regarde s'il y a un triangle en dessous à droite
        If trg1 = 0 Then

            ' This second mode runs only when the first did not snap. It tries to drop the tile 30
            ' pixels to the left of an anchor, so the anchor's left side g meets this tile's right
            ' side, chiffre1d.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'a identifié
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10 pixel tolerance, but measured against the slot 30 pixels
                                ' left of the anchor.
                                If triangle9_1.Top - ctrl.Top <= 10 And triangle9_1.Top - ctrl.Top >= -10 And triangle9_1.Left - (ctrl.Left - 30) <= 10 And triangle9_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then 'couleur du triangle désactivé
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Here the anchor's left side supplies the value, so
                                        ' chiffre2g is paired with chiffre1d in the exercise.
                                        chiffre2g = chiffreg       'la nuance est que ici le triangle désactivé est le chiffreG
                                        triangle9_1.Top = ctrl.Top             'mettre à la position du triangle invisible
                                        ' Snaps to the exact grid slot so the exact-equality
                                        ' neighbour tests below can match.
                                        triangle9_1.Left = ctrl.Left - 30      'ajout de 30 pour mettrele triangle qui sort de al souris ascotié avec celui qui existe =triangle d-g-h-b
                                        triangle9_1.Enabled = False 'desactivation pour Disable triangle9_1 dans le Mousemove
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                        triangle9_1.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                'rechercher si un triangle 3 triangle est présent,d'où la boucle dans une boucle
                'On recherche s'il y a des triangles cachés à droite dans Panel1
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'lequel parmi les triangles invisibles(disabled)?
                                    ' The second neighbour sits 30 pixels to the left. Its right
                                    ' side d meets this tile's left side, chiffre1g, and accepts
                                    ' only colour 2 or 4.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'voici la ou on definie par hasard quel triangle on veut dans le sens gauche
                                    If triangle9_1.Left - 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'couleur du triangle activé
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'prend la valeur de chiffrage-_X:" d-g-b-h" pour savoir si ca vient droite,gauche, bas, haut
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else 'on remet le triangle à sa place si la couleur ne va pas!!!!!!!!!!!!!
                                            triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'Ici on cherche s'il y a un triangle 3 haut
            If trg2 = 1 Then   'the triangle is detected in the Panel1
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'lequel parmi les triangles invisibles(disabled)?
                                    ' The third neighbour again sits exactly 53 pixels below with
                                    ' its top side h, so it is paired with chiffre1b.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle9_1.Top + 53 = ctrl3.Top And triangle9_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then 'couleur du triangle désactivé
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'prend la valeur de chiffrage-_X:" d-g-b-h" pour savoir si ca vient droite,gauche, bas, haut
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy test as in the first mode. It must come before the window is opened
            ' so an occupied slot is neither shown nor counted.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'lequel parmi les triangles invisibles(disabled)?
                                If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                    triangle9_1.Enabled = True
                                    triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                    triangle9_1.Left = triangle9_2.Left
                                    triangle9_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The exercise layout is the same as in the first mode, but the operands are taken
            ' from the left and right sides the other way round.
            If trg2 = 1 Then 'calcul de l'operation
                Dim i = New calculseul
                i.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then i.chiffre1.Text = chiffre2g : i.chiffre2.Text = chiffre1d : i.signe1.Text = "+"
                If operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        i.chiffre1.Text = chiffre2g : i.chiffre2.Text = chiffre1d
                    Else : i.chiffre1.Text = chiffre1d : i.chiffre2.Text = chiffre2g
                    End If
                    i.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        i.chiffre1.Text = chiffre2g : i.chiffre2.Text = chiffre1d
                    Else : i.chiffre1.Text = chiffre1d : i.chiffre2.Text = chiffre2g
                    End If
                    i.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        i.chiffre1.Text = chiffre2g : i.chiffre2.Text = chiffre1d
                    Else : i.chiffre1.Text = chiffre1d : i.chiffre2.Text = chiffre2g
                    End If
                    i.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then i.chiffre3.Text = chiffre3d : i.chiffre4.Text = chiffre1g : i.signe2.Text = "+"
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            i.chiffre3.Text = chiffre3d : i.chiffre4.Text = chiffre1g
                        Else : i.chiffre3.Text = chiffre1g : i.chiffre4.Text = chiffre3d
                        End If
                        i.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            i.chiffre3.Text = chiffre3d : i.chiffre4.Text = chiffre1g
                        Else : i.chiffre3.Text = chiffre1g : i.chiffre4.Text = chiffre3d
                        End If
                        i.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            i.chiffre3.Text = chiffre3d : i.chiffre4.Text = chiffre1g
                        Else : i.chiffre3.Text = chiffre1g : i.chiffre4.Text = chiffre3d
                        End If
                        i.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b : i.signe3.Text = "+"
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                        Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                        End If
                        i.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                        Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                        End If
                        i.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                        Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                        End If
                        i.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then i.chiffre3.Text = "/" : i.chiffre4.Text = "/" : i.resultat2.Text = "/" : i.resultat2.Enabled = False
                If trh2 = 0 Then i.chiffre5.Text = "/" : i.chiffre6.Text = "/" : i.resultat3.Text = "/" : i.resultat3.Enabled = False
                If trd2 = 0 And trh2 = 0 Then i.total.Text = "/" : i.total.Enabled = False

                If chiffremultiple = 1 Then
                    i.m1.Text = nombrechiffre & " x"
                    i.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        i.m3.Text = nombrechiffre & " x"
                        i.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        i.m5.Text = nombrechiffre & " x"
                        i.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

'----------------------------------------Avec un triangle placé en haut------------------------------------
        'a - regarde s'il y a un triangle en haut
        If trg1 = 0 And trg2 = 0 Then


            ' The third mode runs only when neither side mode snapped. It places the tile 53
            ' pixels above an anchor, so the anchor's top side h meets this tile's bottom side,
            ' chiffre1b.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'a identifié
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is Top - anchor Top + 53 within 10 pixels either way.
                                ' For example, anchor Top 200 and drop Top 150 gives 150 - 200 +
                                ' 53 = 3, which is inside.
                                If triangle9_1.Top - ctrl.Top + 53 <= 10 And triangle9_1.Top - ctrl.Top + 53 >= -10 And triangle9_1.Left - ctrl.Left <= 10 And triangle9_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then 'couleur du triangle désactivé
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps exactly 53 pixels above the anchor, the same
                                        ' vertical step the other modes use to look for a tile
                                        ' below.
                                        triangle9_1.Top = ctrl.Top - 53   'triangle visible
                                        triangle9_1.Left = ctrl.Left
                                        triangle9_1.Enabled = False 'desactivation pour Disable triangle9_1 dans le Mousemove
                                        trg3 = 1
                                    Else
                                        triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                        triangle9_1.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                'rechercher si un triangle 3 triangle est présent,d'où la boucle dans une boucle
                'On recherche s'il y a des triangles cachés à droite dans Panel1
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'lequel parmi les triangles invisibles(disabled)?
                                    ' The side neighbour 30 pixels to the left offers its right
                                    ' side d, which accepts only colour 2 or 4.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'voici la ou on definie par hasard quel triangle on veut dans le sens gauche
                                    If triangle9_1.Left - 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else 'on remet le triangle à sa place si la couleur ne va pas!
                                            triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then   'a triangle is detected in the Panel1
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'lequel parmi les triangles invisibles(disabled)?
                                    ' The side neighbour 30 pixels to the right offers its left
                                    ' side g, which accepts only colour 3 or 4. It sets the same
                                    ' trd3 flag as the left one.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    'voici la ou on definie par hasard quel triangle on veut dans le sens gauche
                                    If triangle9_1.Left + 30 = ctrl3.Left And triangle9_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else 'on remet le triangle à sa place si la couleur ne va pas!!!!!!!!!!!!!
                                            triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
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
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'lequel parmi les triangles invisibles(disabled)?
                                If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                    triangle9_1.Enabled = True
                                    triangle9_1.Top = triangle9_2.Top 'on relache la souris sur un triangle qui n'a pas la bonne couleur
                                    triangle9_1.Left = triangle9_2.Left
                                    triangle9_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then 'calcul de l'operation
                Dim i = New calculseul 'calcule
                i.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' In this mode the first exercise line pairs the anchor's top value chiffre2h with
                ' this tile's bottom value chiffre1b.
                If operation = 1 Then i.chiffre1.Text = chiffre2h : i.chiffre2.Text = chiffre1b : i.signe1.Text = "+"
                If operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        i.chiffre1.Text = chiffre2h : i.chiffre2.Text = chiffre1b
                    Else : i.chiffre1.Text = chiffre1b : i.chiffre2.Text = chiffre2h
                    End If
                    i.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'par contre, le Randomize est donnée ici
                    If mul = 1 Then
                        i.chiffre1.Text = chiffre2h : i.chiffre2.Text = chiffre1b
                    Else : i.chiffre1.Text = chiffre1b : i.chiffre2.Text = chiffre2h
                    End If
                    i.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        i.chiffre1.Text = chiffre2h : i.chiffre2.Text = chiffre1b
                    Else : i.chiffre1.Text = chiffre1b : i.chiffre2.Text = chiffre2h
                    End If
                    i.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then i.chiffre3.Text = chiffre3d : i.chiffre4.Text = chiffre1g : i.signe2.Text = "+"
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            i.chiffre3.Text = chiffre3d : i.chiffre4.Text = chiffre1g
                        Else : i.chiffre3.Text = chiffre1g : i.chiffre4.Text = chiffre3d
                        End If
                        i.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            i.chiffre3.Text = chiffre3d : i.chiffre4.Text = chiffre1g
                        Else : i.chiffre3.Text = chiffre1g : i.chiffre4.Text = chiffre3d
                        End If
                        i.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            i.chiffre3.Text = chiffre3d : i.chiffre4.Text = chiffre1g
                        Else : i.chiffre3.Text = chiffre1g : i.chiffre4.Text = chiffre3d
                        End If
                        i.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b : i.signe3.Text = "+"
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                        Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                        End If
                        i.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                        Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                        End If
                        i.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            i.chiffre5.Text = chiffre4h : i.chiffre6.Text = chiffre1b
                        Else : i.chiffre5.Text = chiffre1b : i.chiffre6.Text = chiffre4h
                        End If
                        i.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then i.chiffre3.Text = "/" : i.chiffre4.Text = "/" : i.resultat2.Text = "/" : i.resultat2.Enabled = False
                If trh3 = 0 Then i.chiffre5.Text = "/" : i.chiffre6.Text = "/" : i.resultat3.Text = "/" : i.resultat3.Enabled = False
                If trd3 = 0 And trh3 = 0 Then i.total.Text = "/" : i.total.Enabled = False

                If chiffremultiple = 1 Then
                    i.m1.Text = nombrechiffre & " x"
                    i.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        i.m3.Text = nombrechiffre & " x"
                        i.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        i.m5.Text = nombrechiffre & " x"
                        i.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Only one of the three modes can have snapped, so a successful drop adds exactly one to
        ' the counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        End If
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' If no mode snapped, the tile goes back to triangle9_2. After a snap it stays where
            ' it was placed.
            triangle9_1.Top = triangle9_2.Top 'on ramene le triangle fixe en bleu si aucun triangle est present
            triangle9_1.Left = triangle9_2.Left
        End If

    End Sub


End Class
