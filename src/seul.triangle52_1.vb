Imports System.Math

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the drop of triangle52_1. Three placements are tried in this order: 30 pixels right
    ''' of a placed triangle, 30 pixels left of one, then 53 pixels above one. The first that snaps
    ''' wins, so a drop opens at most one exercise window. A colour mismatch sends the piece back to
    ''' the position of triangle52_2 and leaves the sub without counting.
    ''' </summary>
    Private Sub triangle52_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_1.MouseUpEvent

        Dim calcul As calculseul 'déclaration pour les calculs
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' A right click swaps the piece for its copy triangle52_2. The placement search below does
        ' not run after a right release.
        If e.button = 2 Then ' sélection d'un schéma de triangle cliqué par click droit va le déposer dans schéma choisi

            triangle52_1.Visible = False
            triangle52_2.Visible = True
            triangle52_2.BringToFront()
            Exit Sub

        End If

        ' Releasing the left button ends the drag before snapping is tried.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The flags are reset on every drop so an earlier placement cannot open a window or raise
        ' the counter. trg1, trg2 and trg3 record which placement snapped; trd and trh record
        ' extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The fixed numbers of this piece. Every exercise pairs one of them with the number read
        ' from the touching side of a placed triangle.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1b = 6

        ' Only names ending in _2, _4 or _6 are scanned as anchors. The dragged triangle52_1 has
        ' an odd suffix, so it is never compared with itself here.
        For a = 1 To 61 ' Paramètre A : va prendre les valeurs de A dans "triangle A_B"
            For b = 2 To 6 Step 2 ' Paramètre B : va prendre les valeurs de B dans "triangle A_B" B ne prend que des valeurs paires

                triangle = "triangle" & a & "_" & b ' permet d'avoir les nom de triangle un par un 

                For Each ctrl In Panel1.Controls 'controle chaque triangle un par un

                    ' A triangle counts as an anchor only if it is already placed (disabled) and
                    ' its Top is above socle1.Top by more than the height of triangle1_1.
                    If ctrl.Name = triangle Then

                        'condition : la position du triangle "triangle_done " par rapport au triangle blanc du bas 
                        'et si sur le triangle blanc du bas la couleur est paire

                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle7_4" gives "7_4" and couleur1 becomes "coul7_4d". The
                            ' length 12 reaches past the end of any name these loops build, so the
                            ' whole suffix is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" ' va chercher les ND en couleurs des triangles de I = G D et H   cd = couleur droit triangle cliqué

                            ' couleur1 is assigned before this call and couleur is tested after
                            ' it. The same order holds for chiffre before chiffrage().
                            couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor, at the anchor's height. Example: anchor at Left
                            ' 100, Top 200; a drop at Left 137, Top 195 passes (137 - 130 = 7, 195
                            ' - 200 = -5) and snaps to Left 130, Top 200. Only colours 1 to 4 on
                            ' the anchor side read with "d" are accepted.
                            If triangle52_1.Top - ctrl.Top <= 10 And triangle52_1.Top - ctrl.Top >= -10 _
                                And triangle52_1.Left - (ctrl.Left + 30) <= 10 And triangle52_1.Left - (ctrl.Left + 30) >= -10 Then   'condition de proximité

                                'le triangle va t-il se connecter ?

                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then     ' 1er tableau de connexion en droit
                                    'condition pour ne pouvoir se connecter que avec les couleurs des ND 1,2, 3 ou 4


                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"     ' permet de récupérer les ND droit de le triangle connecter

                                    chiffrage() ' permet de récupérer le ND dans chiffrage function

                                    chiffre2d = chiffred ' envoie le  ND récupéré de chiffrage en variable dynamique

                                    ' Snapping to exact anchor coordinates lets the later
                                    ' neighbour scans use strict equality (Left + 30, Left - 30,
                                    ' Top + 53) instead of a tolerance.
                                    triangle52_1.Top = ctrl.Top
                                    triangle52_1.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, which is the test every
                                    ' scan uses to find anchors. Each later rejection re-enables
                                    ' it before sending it home.
                                    triangle52_1.Enabled = False
                                    trg1 = 1


                                Else
                                    ' Nothing has been changed yet on this path, so only the
                                    ' position is restored before leaving.
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left

                                    Exit Sub 'permet de quitter la couleur ne correspond pas au tableaux de connection

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, look for a placed triangle exactly 30 pixels to its right.
        ' Colour 3 or 4 on its side read with "g" adds a second exercise; any other colour cancels
        ' the whole placement.
        If trg1 = 1 Then ' recherche à connecter deux triangles pour le calcul addition soustraction ou multiplication ou division et donner une résultat


            For c = 1 To 61 ' Paramètre C : va prendre les valeurs de A dans "triangle A_B"
                For d = 2 To 6 Step 2 ' Paramètre D : va prendre les valeurs de B dans "triangle A_B" B ne prend que des valeurs paires

                    triangle2 = "triangle" & c & "_" & d ' permet d'avoir les nom de triangle un par un à partie de C et D


                    For Each ctrl2 In Panel1.Controls 'controle chaque triangle un par un


                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then 'Condition la position d'un triangle sur le plateau de jeu = couleur ND du schéma = 4 A  de M


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" ' va chercher les ND en couleurs des triangles de I = G D et H  , cg = couleur gauche triangle cliqué

                                couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                                'le triangle va t-il se connecter ? 

                                If triangle52_1.Left + 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then     ' 1er tableau de connexion en droit
                                    'condition pour ne pouvoir se connecter que avec les couleurs des ND 1,2, 3 ou 4


                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"     ' permet de récupérer les ND droit de le triangle connecter

                                        chiffrage() ' permet de récupérer le ND dans chiffrage function

                                        chiffre3g = chiffreg ' envoie le  ND récupéré de chiffrage en variable dynamique
                                        trd1 = 1


                                    Else
                                        ' Undo the snap completely. If Enabled were not restored,
                                        ' the piece would stay marked as placed while back at the
                                        ' position of triangle52_2.
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        triangle52_1.Enabled = True
                                        Exit Sub ' Va quitter cette ligne ou avait été cliqué le triangle


                                    End If

                                End If




                            End If

                        End If

                    Next
                Next
            Next

        End If

        'Pour que les chiffres haut vienne connecter avec les chiffres les chiffre_g et d  seuls ou avec les couleurs

        If trg1 = 1 Then


            ' Same for a placed triangle exactly 53 pixels below, at the same Left. Only colour 1
            ' or 4 on its side read with "h" is accepted, and a match adds the third exercise.
            For f = 1 To 61 ' Paramètre F : va prendre les valeurs de F dans "triangle F_G"
                For g = 2 To 6 Step 2 ' Paramètre G : va prendre les valeurs de G dans "triangle C_D" G ne prend que des valeurs paires


                    triangle3 = "triangle" & f & "_" & g ' permet d'avoir les nom de triangle un par un à partie de F et G

                    For Each ctrl3 In Panel1.Controls 'controle chaque triangle un par un

                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then 'Condition la position d'un triangle sur le plateau de jeu = couleur ND du schéma


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" ' va chercher les ND en couleurs des triangles de I = G D et H  , ch = couleur gauche triangle cliqué

                                couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                                'le triangle va t-il se connecter ? 

                                If triangle52_1.Top + 53 = ctrl3.Top And triangle52_1.Left = ctrl3.Left Then     ' 1er tableau de connexion en droit
                                    'condition pour ne pouvoir se connecter que avec les couleurs des ND 1,2, 3 ou 4


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"     ' permet de récupérer les ND droit de le triangle connecter

                                        chiffrage() ' permet de récupérer le ND dans chiffrage function

                                        chiffre4h = chiffreh ' envoie le  ND récupéré de chiffrage en variable dynamique
                                        trh1 = 1


                                    Else
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        triangle52_1.Enabled = True

                                        Exit Sub ' Va quitter cette ligne ou avait été cliqué le triangle



                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If

        ''''''''''''''''GE'''''''''''''''''''''''''''

        For h = 1 To 61
            ' Overlap guard over the odd-suffixed names. If another placed triangle sits at
            ' exactly these coordinates, the piece goes back and the sub ends before any window
            ' opens or the counter moves. triangle52_1 is excluded by name because it always
            ' matches its own position.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left And ctrl4.Name <> "triangle52_1" Then

                                triangle52_1.Enabled = True
                                triangle52_1.Top = triangle52_2.Top
                                triangle52_1.Left = triangle52_2.Left
                                triangle52_1.Enabled = True
                                Exit Sub

                            End If
                        End If

                    End If
                Next
            Next

        Next


        ' At most one of trg1, trg2 and trg3 is set, so one calculseul window is created per
        ' successful drop. Rows 2 and 3 of the window are filled only when the extra neighbours
        ' were found.
        If trg1 = 1 Then

            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign for every row of the window: 1 "+", 2 "-", 3 "x", 4 ":".
            If operation = 1 Then

                ' Row 1 pairs the anchor's number with 2, this piece's number on the side facing
                ' it.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' The larger number goes first so the subtraction never asks for a negative
                ' result. Example: 2 and 6 gives "6 - 2". On a tie both orders show the same pair.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1 or 2 with
                ' even odds. Only the operand order of the product is randomised; the answer does
                ' not change.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then


                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' The larger number goes first for division as well. Example: 2 and 6 gives "6 :
                ' 2".
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"


            End If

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
                    mul = Int((2 * Rnd()) + 1)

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
                    mul = Int((2 * Rnd()) + 1)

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


            ' With no second neighbour, row 2 shows "/" and its answer box is disabled so it
            ' cannot be filled in.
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

            ' A single exercise has nothing to add up, so the total box is blocked as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets nombrechiffre followed by " x" as
            ' a prefix, only on rows that hold an exercise.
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
        '1er tableau :

        If trg1 = 0 Then
            ' Second placement, tried only when none snapped to the right. The piece goes 30
            ' pixels left of a placed triangle whose side read with "g" has colour 3 or 4.
            For a = 1 To 61 ' Paramètre A : va prendre les valeurs de A dans "triangle A_B"
                For b = 2 To 6 Step 2 ' Paramètre B : va prendre les valeurs de B dans "triangle A_B" B ne prend que des valeurs paires

                    triangle = "triangle" & a & "_" & b ' permet d'avoir les nom de triangle un par un 

                    For Each ctrl In Panel1.Controls 'controle chaque triangle un par un

                        If ctrl.Name = triangle Then

                            'condition : la position du triangle "triangle_done " par rapport au triangle blanc du bas 
                            'et si sur le triangle blanc du bas la couleur est paire

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" ' va chercher les ND en couleurs des triangles de I = G D et H   cd = couleur droit triangle cliqué

                                couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                                ' Tolerance is 10 pixels either way around Left - 30 of the
                                ' anchor. Example: anchor at Left 100 accepts drops from Left 60
                                ' to 80 and snaps to 70.
                                If triangle52_1.Top - ctrl.Top <= 10 And triangle52_1.Top - ctrl.Top >= -10 _
                                    And triangle52_1.Left - (ctrl.Left - 30) <= 10 And triangle52_1.Left - (ctrl.Left - 30) >= -10 Then   'condition de proximité


                                    'le triangle va t-il se connecter ?

                                    If couleur = 3 Or couleur = 4 Then
                                        'condition pour ne pouvoir se connecter que avec les couleurs des ND 1,2, 3 ou 4


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"     ' permet de récupérer les ND droit de le triangle connecter

                                        chiffrage() ' permet de récupérer le ND dans chiffrage function

                                        chiffre2g = chiffreg ' envoie le  ND récupéré de chiffrage en variable dynamique

                                        triangle52_1.Top = ctrl.Top
                                        triangle52_1.Left = ctrl.Left - 30

                                        triangle52_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left

                                        Exit Sub  ' Va quitter la cette ligne ou avait été cliqué le triangle

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Then a placed triangle exactly 30 pixels further left, side read with "d", accepting
            ' any colour from 1 to 4.
            If trg2 = 1 Then ' recherche à connecter deux triangles pour le calcul addition soustraction ou multiplication ou division et donner une résultat


                For c = 1 To 61 ' Paramètre C : va prendre les valeurs de A dans "triangle A_B"
                    For d = 2 To 6 Step 2 ' Paramètre D : va prendre les valeurs de B dans "triangle A_B" B ne prend que des valeurs paires

                        triangle2 = "triangle" & c & "_" & d ' permet d'avoir les nom de triangle un par un à partie de C et D


                        For Each ctrl2 In Panel1.Controls 'controle chaque triangle un par un


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then 'Condition la position d'un triangle sur le plateau de jeu = couleur ND du schéma = 4 A  de M


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" ' va chercher les ND en couleurs des triangles de I = G D et H  , cg = couleur gauche triangle cliqué

                                    couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                                    'le triangle va t-il se connecter ? 

                                    If triangle52_1.Left - 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then     ' 1er tableau de connexion en droit
                                        'condition pour ne pouvoir se connecter que avec les couleurs des ND 1,2, 3 ou 4


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"     ' permet de récupérer les ND droit de le triangle connecter

                                            chiffrage() ' permet de récupérer le ND dans chiffrage function

                                            chiffre3d = chiffred ' envoie le  ND récupéré de chiffrage en variable dynamique
                                            trd2 = 1

                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True


                                            Exit Sub ' Va quitter cette ligne ou avait été cliqué le triangle


                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If

            'Pour que les chiffres haut vienne connecter avec les chiffres les chiffre_g et d  seuls ou avec les couleurs

            If trg2 = 1 Then


                For f = 1 To 61 ' Paramètre F : va prendre les valeurs de F dans "triangle F_G"
                    For g = 2 To 6 Step 2 ' Paramètre G : va prendre les valeurs de G dans "triangle C_D" G ne prend que des valeurs paires


                        triangle3 = "triangle" & f & "_" & g ' permet d'avoir les nom de triangle un par un à partie de F et G

                        For Each ctrl3 In Panel1.Controls 'controle chaque triangle un par un

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then 'Condition la position d'un triangle sur le plateau de jeu = couleur ND du schéma


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" ' va chercher les ND en couleurs des triangles de I = G D et H  , ch = couleur gauche triangle cliqué

                                    couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                                    'le triangle va t-il se connecter ? 

                                    If triangle52_1.Top + 53 = ctrl3.Top And triangle52_1.Left = ctrl3.Left Then     ' 1er tableau de connexion en droit
                                        'condition pour ne pouvoir se connecter que avec les couleurs des ND 1,2, 3 ou 4


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"     ' permet de récupérer les ND droit de le triangle connecter

                                            chiffrage() ' permet de récupérer le ND dans chiffrage function

                                            chiffre4h = chiffreh ' envoie le  ND récupéré de chiffrage en variable dynamique
                                            trh2 = 1

                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True


                                            Exit Sub ' Va quitter cette ligne ou avait été cliqué le triangle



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

                            If ctrl4.Enabled = False Then

                                If triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left And ctrl4.Name <> "triangle52_1" Then

                                    triangle52_1.Enabled = True
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    triangle52_1.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' tableau
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                ' In this window row 1 pairs the anchor's number with 4, this piece's number on
                ' the side facing it.
                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d

                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"

                End If



                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g

                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b

                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else

                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else

                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = ":"

                    End If
                End If

                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ''''''''''' fin 2 ème   tableau: gauche

        'Le triangle sur le schema n'a pas été récupérer  à gauche ou à droite

        If trg1 = 0 And trg2 = 0 Then

            'Recherche de triangle immobile dans le plateau:
            For a = 1 To 61 ' Paramètre A : va prendre les valeurs de A dans "triangle A_B"
                ' Third placement, tried only when neither side snapped. The piece goes 53 pixels
                ' above a placed triangle whose side read with "h" has colour 1 or 4.
                For b = 2 To 6 Step 2 ' Paramètre B : va prendre les valeurs de B dans "triangle A_B" B ne prend que des valeurs paires

                    triangle = "triangle" & a & "_" & b ' permet d'avoir les nom de triangle un par un 

                    For Each ctrl In Panel1.Controls 'controle chaque triangle un par un

                        If ctrl.Name = triangle Then

                            'condition : la position du triangle "triangle_done " par rapport au triangle blanc du bas 
                            'et si sur le triangle blanc du bas la couleur est paire

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" ' va chercher les ND en couleurs des triangles de I = G D et H   cd = couleur droit triangle cliqué

                                couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                                ' Accepts a drop within 10 pixels of ctrl.Top - 53 and of the
                                ' anchor's Left. Example: anchor at Top 300 accepts Top 237 to 257
                                ' and snaps to 247.
                                If triangle52_1.Top - ctrl.Top + 53 <= 10 And triangle52_1.Top - ctrl.Top + 53 >= -10 _
                                    And triangle52_1.Left - ctrl.Left <= 10 And triangle52_1.Left - ctrl.Left >= -10 Then   'condition de proximité

                                    If couleur = 1 Or couleur = 4 Then ' condition de connexion pour voir si la couleur cliqué peu ce connecté à celle du triangle immmobile seulement

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" ' permet d'aller chercher le ND de la couleurs droit de le triangle immoblile à connecter le triangle sur le schema

                                        chiffrage() ' chercher le ND dans le function

                                        chiffre2h = chiffreh ' le ND est attribuer à la variable dynamique 1er colonne

                                        triangle52_1.Top = ctrl.Top - 53
                                        triangle52_1.Left = ctrl.Left


                                        triangle52_1.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left

                                        Exit Sub ' Fonction ne laisse pas le triangle sur schéma dans le plateau de jeu si ND ne corresponds pas aux schéma

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Then a placed triangle exactly 30 pixels to the left, side read with "d", accepting
            ' colours 1 to 4.
            If trg3 = 1 Then


                For c = 1 To 61 ' Paramètre C : va prendre les valeurs de A dans "triangle A_B"
                    For d = 2 To 6 Step 2 ' Paramètre D : va prendre les valeurs de B dans "triangle A_B" B ne prend que des valeurs paires

                        triangle2 = "triangle" & c & "_" & d ' permet d'avoir les nom de triangle un par un à partir de C et D


                        For Each ctrl2 In Panel1.Controls 'controle chaque triangle un par un


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then 'Condition la position d'un triangle sur le plateau de jeu = couleur ND du schéma = 4 A  de M

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" ' va chercher les ND en couleurs des triangles de I = G D et H  , cg = couleur gauche triangle cliqué

                                    couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                                    'le triangle va t-il se connecter ? 

                                    If triangle52_1.Left - 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then     ' 1er tableau de connexion en droit
                                        'condition pour ne pouvoir se connecter que avec les couleurs des ND 1,2, 3 ou 4


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"     ' permet de récupérer les ND droit de le triangle connecter

                                            chiffrage() ' permet de récupérer le ND dans chiffrage function

                                            chiffre3d = chiffred ' envoie le  ND récupéré de chiffrage en variable dynamique
                                            trd3 = 1


                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True


                                            Exit Sub ' Va quitter cette ligne ou avait été cliqué le triangle


                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            'Pour que les chiffres haut vienne connecter avec les chiffres les chiffre_g et d  seuls ou avec les couleurs

            If trg3 = 1 Then

                ' Then a placed triangle exactly 30 pixels to the right, side read with "g",
                ' accepting colour 3 or 4.
                For f = 1 To 61 ' Paramètre F : va prendre les valeurs de F dans "triangle F_G"
                    For g = 2 To 6 Step 2 ' Paramètre G : va prendre les valeurs de G dans "triangle C_D" G ne prend que des valeurs paires

                        triangle3 = "triangle" & f & "_" & g ' permet d'avoir les nom de triangle un par un à partie de F et G

                        For Each ctrl3 In Panel1.Controls 'controle chaque triangle un par un

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then 'Condition la position d'un triangle sur le plateau de jeu = couleur ND du schéma

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" ' va chercher les ND en couleurs des triangles de I = G D et H  , cg = couleur gauche triangle cliqué

                                    couleur_triangle() ' récupère de la function couleur les ND des trois couleurs du triangle G D et H

                                    'le triangle va t-il se connecter ? 

                                    If triangle52_1.Left + 30 = ctrl3.Left And triangle52_1.Top = ctrl3.Top Then     ' 1er tableau de connexion en droit
                                        'condition pour ne pouvoir se connecter que avec les couleurs des ND 1,2, 3 ou 4


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"     ' permet de récupérer les ND droit de le triangle connecter

                                            chiffrage() ' permet de récupérer le ND dans chiffrage function

                                            chiffre3g = chiffreg ' envoie le  ND récupéré de chiffrage en variable dynamique
                                            trd3 = 1


                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True


                                            Exit Sub ' Va quitter cette ligne ou avait été cliqué le triangle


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

                            If ctrl4.Enabled = False Then

                                If triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left And ctrl4.Name <> "triangle52_1" Then

                                    triangle52_1.Enabled = True
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    triangle52_1.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next

            Next

            If trg3 = 1 Then

                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then


                    ' In this window row 1 pairs the number of the triangle below with 6.
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b

                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then


                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = ":"


                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g

                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b

                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else

                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else

                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        ' Only drops that passed every check reach this point, because each rejection above leaves
        ' with Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No placement matched. The piece was never disabled on this path, so only its position is
        ' restored.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then


            triangle52_1.Top = triangle52_2.Top
            triangle52_1.Left = triangle52_2.Left


        End If

    End Sub
End Class
