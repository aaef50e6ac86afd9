Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle29_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_3.MouseUpEvent
        ' calculer si les triangles sont superposés

        ' triangle gauche 
        ' Récupération de la couleur de la zone où le triangle est posé 

        If e.button = 2 Then ' bouton droit active rotation
            ' The right button swaps which copy is visible: triangle29_3 is hidden and
            ' triangle29_4 is shown on top. The placement checks below do not run on triangle29_3.
            triangle29_3.Visible = False ' on masque le triangle mobile
            triangle29_4.Visible = True 'on affiche le triangle fixe
            triangle29_4.BringToFront() ' on remet le triangle fixe au dessus
            Exit Sub

        End If


        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown.
            _mouseDown = False
        End If
        ' Every release clears all placement flags, so an earlier drop cannot mark a row as
        ' filled. The digit variables are not cleared. That is why rows whose flag is 0 are
        ' overwritten with "/" further down.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the digits of this tile: 3 on the left edge, 7 on the right edge, 3 at the
        ' bottom. Each sheet row pairs one of them with the touching digit of a fixed tile.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 3

        ' on parcourt les triangles fixes pour savoir si le chiffre gauche du triangle mobile est superposé a un triangle fixe
        '***************************************************************************************************

        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Only names ending _2, _4 and _6 can anchor, which gives 183 names over 61 rows.
                ' Each name is compared against every control of Panel1, so with 150 controls one
                ' scan makes 27,450 comparisons, and one release can run several scans.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then        ' c'est un triangle
                        ' Only disabled (placed) tiles whose Top is above socle1.Top minus one
                        ' tile height can anchor a drop, so tiles still on the base cannot. The
                        ' neighbour scans further on do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then ' triangle posé et pas sur le socle mais bien en haut
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The length 12 only has to cover
                            ' the rest of the name. The suffix d, g or h chooses which zone of the
                            ' fixed tile is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" ' calcul couleur de la zone de chiffre droit du triangle posé
                            ' couleur1 has to be set before this call, and couleur is tested only
                            ' after it. The call runs for every placed tile, whether it overlaps
                            ' or not.
                            couleur_triangle() ' appel de la sub couleur pour connaitre la couleur de la zone situé en dessous du triangle mobile
                            ' This is a loose match. Top must be within 10 of the fixed tile, and
                            ' Left within 10 of the fixed Left + 30. Example: a fixed tile at Left
                            ' 200, Top 100 accepts Left 220–240 and Top 90–110, and the mobile
                            ' then snaps to Left 230, Top 100.
                            If ((triangle29_3.Top - ctrl.Top <= 10 And triangle29_3.Top - ctrl.Top >= -10) And (triangle29_3.Left - (ctrl.Left + 30) <= 10 And triangle29_3.Left - (ctrl.Left + 30) >= -10)) Then ' triangles superposés?

                                ' Each edge accepts its own colour code or 4: code 1 for a d zone,
                                ' 2 for a g zone, 3 for an h zone. Only overlapping tiles reach
                                ' this test. The scan does not stop after a match, so a later
                                ' overlapping tile can still reject the drop.
                                If (couleur = 1 Or couleur = 4) Then ' si les couleurs fixes et mobiles sont identiques et différentes de blanc alors on calcule les chiffres
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" ' on calcule le chiffre superposé dans une sub
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offsets is what lets the neighbour
                                    ' scans below use strict equality. Without it, a drop a few
                                    ' pixels off would never find its right, left or lower
                                    ' neighbour.
                                    triangle29_3.Top = ctrl.Top
                                    triangle29_3.Left = ctrl.Left + 30
                                    ' Disabling the mobile marks it as placed, which is the same
                                    ' test every scan uses for fixed tiles.
                                    triangle29_3.Enabled = False
                                    trg1 = 1 ' indique que le chiffre gauche du triangle mobile est posé sur un triangle fixe
                                Else
                                    ' A colour mismatch on the anchor returns the tile to
                                    ' triangle29_2's Top and Left and ends the handler. It runs no
                                    ' later scan, opens no sheet and leaves the counter unchanged.
                                    triangle29_3.Top = triangle29_2.Top ' on remet le triangle à sa place d'origine
                                    triangle29_3.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        '*****************************************************************************************

        ' si le chiffre gauche du triangle mobile est superposé a un triangle fixe on vérifie si le chiffre droit du triangle mobile est superposé a un triangle fixe

        '*****************************************************************************
        ' triangle droit 
        If trg1 = 1 Then ' si le chiffre gauche du tgm est superposé a un triangle fixe alors....

            '+On parcourt les triangles fixes pour verifier si le triangle mobile est superposé avec un triangle fixe
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then        ' c'est un triangle
                            If ctrl2.Enabled = False Then ' triangle posé 
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'calcul de la couleur
                                couleur_triangle() ' appel de la sub couleur pour la couleur des zones
                                ' Strict equality works here only because the mobile was already
                                ' snapped. With the mobile at Left 230, Top 100, the right
                                ' neighbour must sit at exactly Left 260, Top 100, and its g zone
                                ' is read.
                                If (triangle29_3.Left + 30 = ctrl2.Left And triangle29_3.Top = ctrl2.Top) Then
                                    ' si le triangle mobile est au meme endroit que le triangle fixe alors c'est qu'ils sont superposés
                                    If couleur = 2 Or couleur = 4 Then ' mettre le chiffre gauche du triangle fixe dans chiffre droit du mobile
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1 ' indique que le chiffre droit du triangle mobile est superposé avec un triangle fixe
                                    Else
                                        ' On a neighbour mismatch the tile goes home and is
                                        ' re-enabled, which undoes the Enabled = False set by the
                                        ' snap.
                                        triangle29_3.Top = triangle29_2.Top ' on remet le triangle mobile à sa place d'origine
                                        triangle29_3.Left = triangle29_2.Left
                                        triangle29_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If ' fin test couleurs positionnement
                            End If 'fin triangle posé 

                        End If ' fin triangle
                    Next ' pour chaque controle
                Next 'd
            Next 'c 
        End If ' fin triangle mobile superposé avec un triangle fixe

        If trg1 = 1 Then 'on calcule le chiffre du bas du tgmo
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then        ' c'est un triangle
                            If ctrl3.Enabled = False Then ' triangle posé 
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" ' calcule la couleur de la zone du bas
                                couleur_triangle() ' appel de la sub pour trouver la couleur de la zone du bas 

                                ' Rows are 53 pixels apart. With the mobile at Top 100, Left 230,
                                ' the tile under it must be at exactly Top 153, Left 230. Its h
                                ' zone faces this tile's bottom digit.
                                If (triangle29_3.Top + 53 = ctrl3.Top And triangle29_3.Left = ctrl3.Left) Then ' si les triangles sont superposés
                                    If couleur = 3 Or couleur = 4 Then ' si les couleurs sont identiques on calcul chiffrefinal
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" ' on calcule le chiffre superposé sur la zone du bas du triangle mobile
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle29_3.Top = triangle29_2.Top ' on remet le triangle mobile à sa place d'origine
                                        triangle29_3.Left = triangle29_2.Left
                                        triangle29_3.Enabled = True 'on reactive le triangle mobile
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If ' fin test si le tgmo est posé sur tf du haut
        '*********************************************************************

        ' parcoure des triangle fixes pour verifier si groupe rouge superposé avec triangle
        '****************************************************************************
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then        ' c'est un triangle
                        If ctrl4.Enabled = False Then ' triangle posé 
                            ' The scans that anchor a tile only look at names ending in _2, _4 and
                            ' _6. The odd-numbered names (_1, _3, _5) are checked here only to
                            ' block a drop: a placed one at exactly the same Top and Left sends
                            ' the mobile home. triangle29_3 is odd-numbered and was disabled by
                            ' the snap, so its own name must be excluded or it would always block
                            ' itself.
                            If triangle29_3.Top = ctrl4.Top And triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then
                                triangle29_3.Enabled = True
                                triangle29_3.Top = triangle29_2.Top
                                triangle29_3.Left = triangle29_2.Left
                                triangle29_3.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If
                Next
            Next
        Next
        '********************************************************************************
        If trg1 = 1 Then
            ' This sheet opens only when the mobile anchored to the right of a fixed tile and
            ' passed the odd-name check. The form is shown first and its fields are filled
            ' afterwards.
            Dim cal1 As New calculseul
            cal1.Show()

            ' When operation is not 1 to 4, neither the digits nor the sign of this row are set
            ' here.
            If operation = 1 Then
                ' Row 1 pairs the fixed tile's right digit with this tile's left digit, the two
                ' digits that touch.
                cal1.chiffre1.Text = chiffre2d
                cal1.chiffre2.Text = chiffre1g
                cal1.signe1.Text = "+"
            ElseIf operation = 2 Then ' soustraction 

                ' The larger value goes first so the difference is never negative: 3 and 7 give "7
                ' - 3". On a tie the Else branch puts this tile's digit first, which gives the
                ' same exercise.
                If chiffre2d > chiffre1g Then
                    cal1.chiffre1.Text = chiffre2d
                    cal1.chiffre2.Text = chiffre1g
                Else
                    cal1.chiffre1.Text = chiffre1g
                    cal1.chiffre2.Text = chiffre2d
                End If
                cal1.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                Randomize()
                ' Rnd returns a value in [0, 1), so this yields 1 or 2 with even odds. Example:
                ' Rnd 0.73 gives Int(2.46) = 2. Randomize reseeds from the system timer on each
                ' call.
                mul = Int((2 * Rnd()) + 1)
                'si mul = 1 alors le grand chiffre sera a gauche
                If mul = 1 Then
                    ' When mul is 1 the fixed tile's digit goes first, otherwise this tile's digit
                    ' goes first. The order depends only on mul, not on which digit is larger.
                    cal1.chiffre1.Text = chiffre2d
                    cal1.chiffre2.Text = chiffre1g
                Else
                    cal1.chiffre1.Text = chiffre1g
                    cal1.chiffre2.Text = chiffre2d

                End If
                cal1.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                ' Division uses the same ordering as subtraction, so the larger digit is the
                ' dividend: 3 and 7 give "7 : 3".
                If chiffre2d > chiffre1g Then
                    cal1.chiffre1.Text = chiffre2d
                    cal1.chiffre2.Text = chiffre1g
                Else
                    cal1.chiffre1.Text = chiffre1g
                    cal1.chiffre2.Text = chiffre2d
                End If
                cal1.signe1.Text = ":"
            End If
            ' Row 2 exists only when the right neighbour matched. It pairs that neighbour's left
            ' digit (chiffre3g) with this tile's right digit (chiffre1d).
            If trd1 = 1 Then
                If operation = 1 Then
                    cal1.chiffre3.Text = chiffre3g
                    cal1.chiffre4.Text = chiffre1d
                    cal1.signe2.Text = "+"
                ElseIf operation = 2 Then ' soustraction 

                    If chiffre3g > chiffre1d Then
                        cal1.chiffre3.Text = chiffre3g
                        cal1.chiffre4.Text = chiffre1d
                    Else
                        cal1.chiffre3.Text = chiffre1d
                        cal1.chiffre4.Text = chiffre3g
                    End If
                    cal1.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize() ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                    mul = Int((2 * Rnd()) + 1)
                    'si mul = 1 alors le grand chiffre sera a gauche
                    If mul = 1 Then
                        cal1.chiffre3.Text = chiffre3g
                        cal1.chiffre4.Text = chiffre1d

                    Else
                        cal1.chiffre3.Text = chiffre1d
                        cal1.chiffre4.Text = chiffre3g

                    End If
                    cal1.signe2.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        cal1.chiffre3.Text = chiffre3g
                        cal1.chiffre4.Text = chiffre1d

                    Else
                        cal1.chiffre3.Text = chiffre1d
                        cal1.chiffre4.Text = chiffre3g

                    End If
                    cal1.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the lower tile's h digit with this tile's bottom digit.
            If trh1 = 1 Then
                If operation = 1 Then
                    cal1.chiffre5.Text = chiffre4h
                    cal1.chiffre6.Text = chiffre1b
                    cal1.signe3.Text = "+"
                ElseIf operation = 2 Then ' soustraction 

                    If chiffre4h > chiffre1b Then
                        cal1.chiffre5.Text = chiffre4h
                        cal1.chiffre6.Text = chiffre1b
                    Else
                        cal1.chiffre5.Text = chiffre1b
                        cal1.chiffre6.Text = chiffre4h
                    End If
                    cal1.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize() ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                    mul = Int((2 * Rnd()) + 1)
                    'si mul = 1 alors le grand chiffre sera a gauche
                    If mul = 1 Then
                        cal1.chiffre5.Text = chiffre4h
                        cal1.chiffre6.Text = chiffre1b

                    Else
                        cal1.chiffre5.Text = chiffre1b
                        cal1.chiffre6.Text = chiffre4h

                    End If
                    cal1.signe3.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then
                        cal1.chiffre5.Text = chiffre4h
                        cal1.chiffre6.Text = chiffre1b

                    Else
                        cal1.chiffre5.Text = chiffre1b
                        cal1.chiffre6.Text = chiffre4h

                    End If
                    cal1.signe3.Text = ":"
                End If

            End If
            ' With no right neighbour, the row's digits and answer box show "/" and the answer box
            ' is disabled, which also hides any digit left from an earlier drop.
            If trd1 = 0 Then
                cal1.chiffre3.Text = "/"
                cal1.chiffre4.Text = "/"
                cal1.resultat2.Text = "/"
                cal1.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                cal1.chiffre5.Text = "/"
                cal1.chiffre6.Text = "/"
                cal1.resultat3.Text = "/"
                cal1.resultat3.Enabled = False

            End If
            ' The total is blocked only when both extra rows are empty, since a single exercise
            ' needs no total.
            If trd1 = 0 And trh1 = 0 Then
                cal1.total.Text = "/"
                cal1.total.Enabled = False
            End If
            '*************************************************************************************
            ' ajout du signe multiplié

            If chiffremultiple = 1 Then
                cal1.m1.Text = nombrechiffre & " x"
                cal1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    cal1.m3.Text = nombrechiffre & " x"
                    cal1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal1.m5.Text = nombrechiffre & " x"
                    cal1.m6.Text = nombrechiffre & " x"
                End If
            End If
            '********************************************************************
        End If 'fin trg1

        ' triangle gauche

        If trg1 = 0 Then
            '   triangle droit
            '********************************************************************************************
            ' si le tgm n'est pas en position du tgm alors on passe a la position gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    ' This scan is tried only when the right-side anchor failed. It uses the same
                    ' loose test, but against the fixed tile's g zone with the mobile to its left.
                    triangle = "triangle" & a & "_" & b
                    ''''''''''''''''''''''''''''''''''''''''
                    'triangle gauche 
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then        ' c'est un triangle
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then ' triangle posé et pas sur le socle mais bien en haut
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" ' calcul couleur de la zone de chiffre gauche du triangle posé
                                couleur_triangle() ' appel de la sub couleur pour connaitre la couleur de la zone situé en dessous du triangle mobile
                                ' The left-side anchor mirrors the right one. Left must be within
                                ' 10 of the fixed Left − 30: a fixed tile at Left 200 accepts
                                ' 160–180 and the mobile snaps to 170.
                                If ((triangle29_3.Top - ctrl.Top <= 10 And triangle29_3.Top - ctrl.Top >= -10) And (triangle29_3.Left - (ctrl.Left - 30) <= 10 And triangle29_3.Left - (ctrl.Left - 30) >= -10)) Then ' triangles superposés?

                                    If couleur = 2 Or couleur = 4 Then ' si les couleurs fixes et mobiles sont identiques et différentes de blanc alors on calcule les chiffres
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() ' sub pour calculer les chiffres
                                        chiffre2g = chiffreg 'récupère la valeur du chiffre de la zone gauche superposé 
                                        triangle29_3.Top = ctrl.Top
                                        triangle29_3.Left = ctrl.Left - 30
                                        triangle29_3.Enabled = False
                                        trg2 = 1 ' indique que le chiffre gauche du triangle mobile est posé sur un triangle fixe
                                        ' gauche is set to 1 here and is never cleared in this
                                        ' handler.
                                        gauche = 1 'indique que le fixe est a gauche
                                    Else
                                        triangle29_3.Top = triangle29_2.Top ' on remet le triangle à sa place d'origine
                                        triangle29_3.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' si le tgm est sur le tf de gauche alors on laisse poursuivre

            ' triangle droit 
            If trg2 = 1 Then
                ' parcourt des triangle pour verifier si le triangle droit et mobile est posé sur un triangle fixe
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then        ' c'est un triangle
                                If ctrl2.Enabled = False Then ' triangle posé 
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'calcul de la couleur
                                    couleur_triangle() ' appel de la sub couleur pour la couleur des zones
                                    ' Once snapped, the left neighbour must be at exactly Left −
                                    ' 30 with the same Top, e.g. Left 140 when the mobile is at
                                    ' 170. Its d zone is read.
                                    If (triangle29_3.Left - 30 = ctrl2.Left And triangle29_3.Top = ctrl2.Top) Then
                                        ' si le meme endroit alors c'est qu'ils sont superposés

                                        If couleur = 1 Or couleur = 4 Then ' mettre le chiffre droit du triangle fixe dans chiffre gauche du mobile
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top ' on remet le triangle mobile à sa place d'origine
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If ' fin test couleurs positionnement
                                End If 'fin triangle posé 

                            End If ' fin triangle
                        Next ' pour chaque controle
                    Next 'd
                Next 'c 
            End If ' fin triangle mobile superposé avec un triangle fixe

            ' si le tgm est positionné sur un tf de droite alors on 
            ' parcourt les tf pour vérifier si le tgm est au dessus
            If trg2 = 1 Then
                ''''''''''''''''
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then        ' c'est un triangle
                                If ctrl3.Enabled = False Then ' triangle posé 
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" ' calcule la couleur de la zone du bas
                                    couleur_triangle() ' appel de la sub pour trouver la couleur de la zone du bas 

                                    If triangle29_3.Top + 53 = ctrl3.Top And triangle29_3.Left = ctrl3.Left Then ' si les triangles sont superposés
                                        If couleur = 3 Or couleur = 4 Then ' si les couleurs sont identiques on calcul chiffrefinal
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" ' on calcule le chiffre superposé sur la zone du bas du triangle mobile
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top ' on remet le triangle mobile à sa place d'origine
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True 'on reactive le triangle mobile
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If ' fin test si le tgmo est posé sur tf du haut
            '*********************************************************************

            ' parcoure des triangle fixes pour verifier si groupe rouge superposé avec triangle
            '****************************************************************************
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then        ' c'est un triangle
                            If ctrl4.Enabled = False Then ' triangle posé 
                                ' This is the same odd-name blocking check. It must stay before
                                ' the sheet is created so that a blocked drop opens nothing and
                                ' counts nothing.
                                If triangle29_3.Top = ctrl4.Top And triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then
                                    triangle29_3.Enabled = True
                                    triangle29_3.Top = triangle29_2.Top
                                    triangle29_3.Left = triangle29_2.Left
                                    triangle29_3.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next
                Next
            Next
            ' fin def parcoure des triangle fixes pour verifier si groupe rouge superposé avec triangle droit
            '****************************************************************************

            If trg2 = 1 Then 'indique si le triangle gauche est posé sur un fixe
                'traitement des chiffres
                Dim cal2 As New calculseul
                ' cal2 mirrors cal1. Row 1 pairs the fixed tile's left digit (chiffre2g) with this
                ' tile's right digit (chiffre1d).
                cal2.Show()
                If operation = 1 Then
                    cal2.chiffre1.Text = chiffre2g
                    cal2.chiffre2.Text = chiffre1d
                    cal2.signe1.Text = "+"
                ElseIf operation = 2 Then ' soustraction 

                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize() ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                    mul = Int((2 * Rnd()) + 1)
                    'si mul = 1 alors le grand chiffre sera a gauche
                    If mul = 1 Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = ":"
                End If
                '*********************************************************
                ' traitement du champs droite superposé 

                If trd2 = 1 Then 'trd2 indique si le triangle gauche a remplacé le droit

                    If operation = 1 Then
                        ' Here row 2 pairs the left neighbour's right digit (chiffre3d) with this
                        ' tile's left digit (chiffre1g).
                        cal2.chiffre3.Text = chiffre3d
                        cal2.chiffre4.Text = chiffre1g
                        cal2.signe2.Text = "+"
                    ElseIf operation = 2 Then ' soustraction 

                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication

                        Randomize() ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                        mul = Int((2 * Rnd()) + 1)
                        'si mul = 1 alors le grand chiffre sera a gauche
                        If mul = 1 Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = ":"
                    End If
                End If
                'traitement du champs bas superposé 
                '*******************************************************************
                If trh2 = 1 Then 'trh2 indique que le triangle gauche a été posé sur le bas 

                    '*********************************************************************
                    If operation = 1 Then
                        cal2.chiffre5.Text = chiffre4h
                        ' Row 3 again pairs the lower tile's h digit with this tile's bottom
                        ' digit.
                        cal2.chiffre6.Text = chiffre1b
                        cal2.signe3.Text = "+"
                    ElseIf operation = 2 Then ' soustraction 

                        If chiffre4h > chiffre1b Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize() ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                        mul = Int((2 * Rnd()) + 1)
                        'si mul = 1 alors le grand chiffre sera a gauche
                        If mul = 1 Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = ":"
                    End If

                End If ' fin trh2 superposition du triangle gauche avec le groupe du bas 

                If trd2 = 0 Then
                    cal2.chiffre3.Text = "/"
                    cal2.chiffre4.Text = "/"
                    cal2.resultat2.Text = "/"
                    cal2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    cal2.chiffre5.Text = "/"
                    cal2.chiffre6.Text = "/"
                    cal2.resultat3.Text = "/"
                    cal2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    cal2.total.Text = "/"
                    cal2.total.Enabled = False
                End If
                '*************************************************************************************
                '*************************************************************************************
                ' ajout du signe multiplié

                If chiffremultiple = 1 Then
                    cal2.m1.Text = nombrechiffre & " x"
                    cal2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        cal2.m3.Text = nombrechiffre & " x"
                        cal2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal2.m5.Text = nombrechiffre & " x"
                        cal2.m6.Text = nombrechiffre & " x"
                    End If
                End If
                '********************************************************************
            End If
        End If ' fin trg1


        ' This block is reached only when neither side anchor matched. So at most one of trg1,
        ' trg2 and trg3 is ever 1, and the counter moves by at most one.
        If trg1 = 0 And trg2 = 0 Then ' si le tgmo n'a pas été posé sur un tf de gauche ou de droite
            ' alors on vérifie s'il a été posé en dessous

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    ''''''''''''''''''''''''''''''''''''''''
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then        ' c'est un triangle
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then ' triangle posé et pas sur le socle mais bien en haut
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" ' calcul couleur de la zone du haut du triangle posé
                                couleur_triangle() ' appel de la sub couleur pour connaitre la couleur de la zone situé en dessous du triangle mobile
                                ' This is the above-a-tile case. Top − ctrl.Top + 53 within 10
                                ' means Top between ctrl.Top − 63 and ctrl.Top − 43. Example: a
                                ' fixed tile at Top 300 accepts 237–257, and the mobile snaps to
                                ' 247 with the same Left.
                                If ((triangle29_3.Top - ctrl.Top + 53 <= 10 And triangle29_3.Top - ctrl.Top + 53 >= -10) And (triangle29_3.Left - ctrl.Left <= 10 And triangle29_3.Left - ctrl.Left >= -10)) Then ' triangles superposés
                                    If couleur = 3 Or couleur = 4 Then ' si les couleurs fixes et mobiles sont identiques et différentes de blanc alors on calcule les chiffres
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage() ' sub pour calculer les chiffres
                                        chiffre2h = chiffreh 'récupère la valeur du chiffre du haut superposé
                                        triangle29_3.Top = ctrl.Top - 53 ' replace le triangle mobile au dessus du triangle fixe
                                        triangle29_3.Left = ctrl.Left
                                        triangle29_3.Enabled = False
                                        trg3 = 1 ' indique que le triangle mobile est posé sur un triangle fixe
                                    Else
                                        triangle29_3.Top = triangle29_2.Top ' on remet le triangle à sa place d'origine
                                        triangle29_3.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            '************************************************************************************************
            '**********************************************************************************************
            ' triangle droit si le tgm est posé sur un triangle droit
            If trg3 = 1 Then
                ' parcourt du triangle pour verifier s'il est posé sur un triangle droit
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then        ' c'est un triangle
                                If ctrl2.Enabled = False Then ' triangle posé 
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'calcul de la couleur
                                    couleur_triangle() ' appel de la sub couleur pour la couleur des zones
                                    ' The left neighbour is read at exactly Left − 30 with its d
                                    ' zone, as in the left-side case.
                                    If triangle29_3.Left - 30 = ctrl2.Left And triangle29_3.Top = ctrl2.Top Then
                                        ' si le meme endroit alors c'est qu'ils sont superposés

                                        If couleur = 1 Or couleur = 4 Then ' mettre le chiffre droit du triangle fixe dans chiffre gauche du mobile
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top ' on remet le triangle mobile à sa place d'origine
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If ' fin test couleurs positionnement
                                End If 'fin triangle posé 

                            End If ' fin triangle
                        Next ' pour chaque controle
                    Next 'd
                Next 'c 
            End If ' fin triangle mobile superposé avec un triangle fixe
            '**************************************************************************************
            '***************************************************************************************
            If trg3 = 1 Then
                ' traitement du groupe gauche 
                '+On parcourt les triangles fixes pour verifier si le triangle mobile est superposé avec un triangle fixe
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then        ' c'est un triangle
                                If ctrl3.Enabled = False Then ' triangle posé 
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'calcul de la couleur
                                    couleur_triangle() ' appel de la sub couleur pour la couleur des zones
                                    If triangle29_3.Left + 30 = ctrl3.Left And triangle29_3.Top = ctrl3.Top Then
                                        ' si le meme endroit alors c'est qu'ils sont superposés

                                        If couleur = 2 Or couleur = 4 Then ' mettre le chiffre gauche du triangle fixe dans chiffre droit du mobile
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_3.Top = triangle29_2.Top ' on remet le triangle mobile à sa place d'origine
                                            triangle29_3.Left = triangle29_2.Left
                                            triangle29_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If ' fin test couleurs positionnement
                                End If 'fin triangle posé 

                            End If ' fin triangle
                        Next ' pour chaque controle
                    Next 'd
                Next 'c 
            End If ' fin triangle mobile superposé avec un triangle droit

            ' parcoure des triangle fixes pour verifier si groupe rouge superposé avec triangle
            '****************************************************************************
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then        ' c'est un triangle
                            If ctrl4.Enabled = False Then ' triangle posé 
                                If triangle29_3.Top = ctrl4.Top And triangle29_3.Left = ctrl4.Left And ctrl4.Name <> "triangle29_3" Then
                                    triangle29_3.Enabled = True
                                    triangle29_3.Top = triangle29_2.Top
                                    triangle29_3.Left = triangle29_2.Left
                                    triangle29_3.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next
                Next
            Next


            ' fin def parcoure des triangle fixes pour verifier si groupe rouge superposé avec triangle
            '****************************************************************************

            ' si le triangle mobile est positionné sous un triangle fixe alors on traite
            If trg3 = 1 Then
                ' traitement du haut
                'traitement des chiffres
                Dim cal3 As New calculseul
                ' cal3 row 1 pairs the h digit of the tile underneath with this tile's bottom
                ' digit.
                cal3.Show()
                If operation = 1 Then
                    cal3.chiffre1.Text = chiffre2h
                    cal3.chiffre2.Text = chiffre1b
                    cal3.signe1.Text = "+"
                ElseIf operation = 2 Then ' soustraction 

                    If chiffre2h > chiffre1b Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize() ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                    mul = Int((2 * Rnd()) + 1)
                    'si mul = 1 alors le grand chiffre sera a gauche
                    If mul = 1 Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = ":"
                End If
                '*********************************************************
                ' traitement du groupe droit
                If trd3 = 1 Then
                    If operation = 1 Then
                        cal3.chiffre3.Text = chiffre3d
                        cal3.chiffre4.Text = chiffre1g
                        cal3.signe2.Text = "+"
                    ElseIf operation = 2 Then ' soustraction 

                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication

                        Randomize() ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                        mul = Int((2 * Rnd()) + 1)
                        'si mul = 1 alors le grand chiffre sera a gauche
                        If mul = 1 Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = ":"
                    End If
                End If
                ' traitement du groupe du haut 
                If trh3 = 1 Then
                    If operation = 1 Then
                        cal3.chiffre5.Text = chiffre4h
                        cal3.chiffre6.Text = chiffre1b
                        cal3.signe3.Text = "+"
                    ElseIf operation = 2 Then ' soustraction 

                        If chiffre4h > chiffre1b Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize() ' il faut randomiser pour savoir si le grand chiffre sera a gauche ou à droite 
                        mul = Int((2 * Rnd()) + 1)
                        'si mul = 1 alors le grand chiffre sera a gauche
                        If mul = 1 Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b

                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h

                        End If
                        cal3.signe3.Text = ":"
                    End If

                End If
                If trd3 = 0 Then
                    cal3.chiffre3.Text = "/"
                    cal3.chiffre4.Text = "/"
                    cal3.resultat2.Text = "/"
                    cal3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    cal3.chiffre5.Text = "/"
                    cal3.chiffre6.Text = "/"
                    cal3.resultat3.Text = "/"
                    cal3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    cal3.total.Text = "/"
                    cal3.total.Enabled = False
                End If
                '*************************************************************************************
                ' ajout du signe multiplié

                If chiffremultiple = 1 Then
                    cal3.m1.Text = nombrechiffre & " x"
                    cal3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cal3.m3.Text = nombrechiffre & " x"
                        cal3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal3.m5.Text = nombrechiffre & " x"
                        cal3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If 'fin trg1 

        ' A successful anchor counts one tile. Every rejection above leaves through Exit Sub
        ' before this line, so rejected drops never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was found, the tile returns to triangle29_2's position. A drop near no
        ' placed tile ends here with no sheet.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_3.Top = triangle29_2.Top
            triangle29_3.Left = triangle29_2.Left
        End If

    End Sub
End Class
