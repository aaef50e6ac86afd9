Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the drop of triangle15_1. Up to three passes try to snap it beside a piece already
    ''' on the board: first to the right of a neighbour, then to its left, then 53 pixels above it.
    ''' Each pass runs only when the passes before it snapped nothing, so the first pass that finds
    ''' a neighbour wins. A colour mismatch on any touching edge sends the piece back to the spot of
    ''' triangle15_2 and leaves at once, with no exercise opened and no piece counted.
    ''' </summary>
    Private Sub triangle15_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_1.MouseUpEvent
        ' With the right button, triangle15_2 is shown in place of this piece and brought to the
        ' front. The placement checks below do not run after the swap.
        If e.button = 2 Then
            triangle15_1.Visible = False
            triangle15_2.Visible = True
            triangle15_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then        'on clique et on repousse la souris donc on déclenche Mouseup
            _mouseDown = False
        End If


        ' All placement flags start at 0 on every release. The passes and the final counter rely
        ' on that to tell whether this release snapped anything.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on the piece's own edges: g for left, d for right, b for bottom.
        ' Each exercise pairs one of them with the number read from the neighbour's touching edge.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1b = 4

        'on va vérifier la triangle ,par exemple triangle1_1 est libre , et est-elle au niveau d'un socle libre

        For a = 1 To 61                         'l'objet triangle et l'objet haut gauche sont de taille identique donc on va tester dans un carré     de 61 par 61, 61 est la hauteur de la piece on fait donc des tests à l'intérieur      de ce carré
            ' Names are tried for numbers 1 to 61 with suffixes 2, 4 and 6, which makes 183 names.
            ' Each name is matched against every control in Panel1, so the cost grows with the
            ' number of controls on the panel.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b 'on va tester toutes les triangles de pieles
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as neighbours, since a piece is disabled once
                        ' it has been placed. Pieces that are not fully above the base socle1,
                        ' that is whose Top is not less than socle1.Top minus a piece height, are
                        ' skipped as anchors. The later edge checks of a pass do not apply this
                        ' rule.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8 letters of "triangle" and keeps the
                            ' rest of the name. For example "triangle7_4" gives "7_4", so couleur1
                            ' becomes "coul7_4d". The last letter picks which edge of the
                            ' neighbour is read.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap window of 10 pixels each way around the spot 30 pixels right of
                            ' the neighbour at the same height. Example: a neighbour at Left 200,
                            ' Top 100 accepts a drop with Left 220 to 240 and Top 90 to 110, and
                            ' the piece lands at exactly Left 230, Top 100. Once the piece has
                            ' snapped, later loop turns compare against its new position, not the
                            ' drop point.
                            If triangle15_1.Top - ctrl.Top <= 10 And triangle15_1.Top - ctrl.Top >= -10 And triangle15_1.Left - (ctrl.Left + 30) <= 10 And triangle15_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted next to every rule, so an edge of colour 4
                                ' fits any side. The edge this piece touches here must otherwise
                                ' be colour 1.
                                If couleur = 1 Or couleur = 4 Then      'la couleur situé en dessous une couleur1 soit blanche
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()                                         'on zoom sur le chiffre blanc dans le triangle
                                    chiffre2d = chiffred
                                    triangle15_1.Top = ctrl.Top
                                    triangle15_1.Left = ctrl.Left + 30
                                    triangle15_1.Enabled = False
                                    trg1 = 1                                'le triangle blanc de gauche est placé
                                Else
                                    ' No Enabled change is needed on this path because the piece
                                    ' has not been disabled yet in this pass.
                                    triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas en dessous une couleur 1
                                    triangle15_1.Left = triangle15_2.Left
                                    ' Exit Sub here skips the other passes and the counter, so a
                                    ' mismatch never opens an exercise.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'on va tester maintenant la triangle blanche de gauche

        If trg1 = 1 Then
            For c = 1 To 61                         'l'objet triangle et l'objet droit sont de taille identique donc on va tester dans un carré     de 61 par 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works here only because the snap above set Top
                                ' and Left to exact values. A neighbour 30 pixels to the right at
                                ' the same height touches this piece's other side edge.
                                If triangle15_1.Left + 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then      'la couleur située à gauche du triangle est une couleur 3 soit rouge
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1                                'le triangle droit de gauche est placé
                                    Else
                                        triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas à droite une couleur 3
                                        triangle15_1.Left = triangle15_2.Left
                                        ' The snap above disabled the piece, so it is enabled
                                        ' again here to let it be dragged once more after it goes
                                        ' back.
                                        triangle15_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'on va tester maintenant la triangle haute gauche

        If trg1 = 1 Then
            For f = 1 To 61                         'l'objet triangle et l'objet haut gauche son de taille identique donc on va tester dans un carré     de 61 par 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' A neighbour exactly 53 pixels lower at the same Left touches the
                                ' horizontal edge of this piece. 53 is the vertical step between
                                ' rows, the same offset the third pass uses to snap.
                                If triangle15_1.Top + 53 = ctrl3.Top And triangle15_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then      'la couleur situé au dessus est une couleur 2 soit noire
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"          'on zoom sur le chiffre noir dans le triangle
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1                                'le triangle haut gauche est placé
                                    Else
                                        triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas en dessous une couleur 2
                                        triangle15_1.Left = triangle15_2.Left
                                        triangle15_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If                          '******************************************************************************************************

        'on va vérifier si ily a un triangle livre non placé en forme de forme 5 *****************************************

        For h = 1 To 61                         'l'objet triangle et l'objet1_1 sont de taille identique donc on va tester dans un carré      de 61 par 61
            ' Step 2 from 1 gives suffixes 1, 3 and 5, while the neighbour scans use 2, 4 and 6.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                triangle15_1.Enabled = True                  'ici test de forme piece 1 et +
                                triangle15_1.Top = triangle15_2.Top          'la cause est qu'il y a deja un triangle de libre
                                triangle15_1.Left = triangle15_2.Left
                                triangle15_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*********************************************************************************************************************************
        'apres avoir obtenu toute les couleurs , on va voir si tous les triangles sont placés
        If trg1 = 1 Then
            ' Every successful snap opens its own new calculseul window. The number fields are
            ' filled after Show, so the window is already visible when they change.
            Dim calcul = New calculseul
            calcul.Show()
            ' Timer2 and valide are set before the exercise fields are filled, in every pass that
            ' snaps.
            Timer2.Enabled = True
            valide.Text = "1"
            ' Only operation values 1 to 4 fill the first exercise. Any other value leaves
            ' chiffre1, chiffre2 and signe1 as the new form created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. Example: 7 and 4 give "7 - 4". Equal numbers take the Else branch and
                ' give the same exercise either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2, each about half the time. Randomize reseeds first, so the factor order
                ' changes from one drop to the next, for example 2 x 4 or 4 x 2.
                mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger number is also the dividend, so the quotient is at least
                ' 1. Example: 8 and 4 give "8 : 4". Nothing here checks that the division is
                ' exact.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            '*************************************************************************************************
            If trd1 = 1 Then
                If operation = 1 Then                           'ICI On test si ily a deja un triangle droit de gauche de placé car le touch event est parti du haut droit du niveau 1
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The same larger-first rule as the first exercise, applied to the right
                    ' neighbour's g number and chiffre1d.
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
                    mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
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
                    ' The bottom-edge exercise uses the same rule with the neighbour's h number
                    ' and chiffre1b.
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
                    mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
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

            ' With no neighbour on this side, both numbers and the answer read "/" and the answer
            ' box is disabled, so that exercise cannot be answered.
            If trd1 = 0 Then                        'masquer la case de drte gauche si le triangle de droite gauche n'est pas placé
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then                            'masquer la case de haute gauche si le triangle de haute gauche n'est pas placé
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' The total is shut off only when both extra exercises are missing. With just one of
            ' them, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then                   'masquer la case total si na case droite gauche et haut non libéré
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' In a multiplication activity each number label gets the nombrechiffre prefix, for
            ' example 3 gives "3 x". m1 and m2 are always set, while m3 to m6 are set only for
            ' sides that really touch a neighbour.
            If chiffremultiple = 1 Then                                 'si c'est une activité de multiplication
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

        ' The second pass runs only when the first pass found no neighbour to snap to on the
        ' right. It tries the mirror spot 30 pixels left of a neighbour, reads that neighbour's g
        ' edge and needs colour 3 or 4.
        If trg1 = 0 Then            'ici il y a eu aucun triangle placé par la droite cette fois ci par la gauche donc on va tester le triangle par la gauche donc on met en couleur2

            '********************************************************************************************
            ' niveau gauche**********************************

            For a = 1 To 61                         'l'objet triangle et l'objet haut gauche sont de taille identique donc on va tester dans un carré     de 61 par 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b 'on va tester toutes les triangles de forme 5
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window mirrors the first pass: 10 pixels each way around
                                ' ctrl.Left minus 30 at the same Top. Example: a neighbour at Left
                                ' 200, Top 100 accepts Left 160 to 180 and snaps the piece to Left
                                ' 170.
                                If triangle15_1.Top - ctrl.Top <= 10 And triangle15_1.Top - ctrl.Top >= -10 And triangle15_1.Left - (ctrl.Left - 30) <= 10 And triangle15_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then      'la couleur est une couleur 3 soit rouge
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_1.Top = ctrl.Top
                                        triangle15_1.Left = ctrl.Left - 30
                                        triangle15_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass, so it stays at its
                                        ' earlier value when the first or third pass snaps.
                                        gauche = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas une couleur 3
                                        triangle15_1.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'on va tester maintenant la triangle blanche de gauche

            If trg2 = 1 Then
                For c = 1 To 61                         'l'objet triangle et l'objet droit sont de taille identique donc on va tester dans un carré     de 61 par 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' After the left snap, a neighbour 30 pixels to the left at
                                    ' the same height touches the piece's other side. Its d edge
                                    ' must be colour 1 or 4.
                                    If triangle15_1.Left - 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then      'la couleur située à gauche du triangle est une couleur 1 soit blanche
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1                                'le triangle droit de gauche est placé
                                        Else
                                            triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas à droite une couleur 1
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on va tester maintenant la triangle haute gauche

            If trg2 = 1 Then
                For f = 1 To 61                         'l'objet triangle et l'objet haut gauche sont de taille identique donc on va tester dans un carré     de 61 par 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle15_1.Top + 53 = ctrl3.Top And triangle15_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then      'la couleur au dessus est une couleur 2 soit noir
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1                                'le triangle haut est placé
                                        Else
                                            triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas au dessus une couleur 2
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on va vérifier si ily a un triangle livre non placé en forme de disposition 5

            For h = 1 To 61                         'l'objet triangle et l'objet1_1 sont de taille identique donc on va tester dans un carré      de 61 par 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                    triangle15_1.Enabled = True                  'ici test de forme piece 1 et +
                                    triangle15_1.Top = triangle15_2.Top          'la cause est qu'il y a deja un triangle de libre
                                    triangle15_1.Left = triangle15_2.Left
                                    triangle15_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '*********************************************************************************************************************************
            'apres avoir obtenu toute les couleurs , on va voir si tous les triangles sont placés
            If trg2 = 1 Then
                Dim calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' In this pass the left neighbour's number pairs with chiffre1d, the piece's right
                ' edge number, instead of chiffre1g.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first rule again, here between chiffre2g and chiffre1d.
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
                    mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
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
                '*************************************************************************************************
                If trd2 = 1 Then
                    If operation = 1 Then                           'ICI On test si ily a deja un triangle droit de gauche de placé car le touch event est parti du haut droit du niveau 1
                        ' The second exercise here pairs the other side neighbour's d number with
                        ' the piece's left number chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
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
                        mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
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

                ' The same placeholder rule as the first pass, driven by this pass's own flags.
                If trd2 = 0 Then                        'masquer la case de drte gauche si le triangle de droite gauche n'est pas placé
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then                            'masquer la case de haute gauche si le triangle de haute gauche n'est pas placé
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then                   'masquer la case total si na case droite gauche et haut non libéré
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then                                 'si c'est une activité de multiplication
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

        End If                          '******************************************************************************************************

        ' The third pass runs only when neither side pass snapped. It places the piece above a
        ' neighbour and reads that neighbour's h edge, which must be colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then            'ici il y a eu aucun triangle placé par la droite cette fois ci par la gauche donc on va tester le triangle par la gauche

            '********************************************************************************************
            ' niveau gauche**********************************

            For a = 1 To 61                         'l'objet triangle et l'objet haut gauche sont de taille identique donc on va tester dans un carré     de 61 par 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b 'on va tester toutes les triangles de forme 5
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test is centred on ctrl.Top minus 53. Example: a neighbour
                                ' at Top 300, Left 200 accepts a drop with Top 237 to 257 and Left
                                ' 190 to 210, and the piece is snapped to Top 247, Left 200.
                                If triangle15_1.Top - ctrl.Top + 53 <= 10 And triangle15_1.Top - ctrl.Top + 53 >= -10 And triangle15_1.Left - ctrl.Left <= 10 And triangle15_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then      'la couleur est une couleur 2 soit noire
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle15_1.Top = ctrl.Top - 53
                                        triangle15_1.Left = ctrl.Left
                                        triangle15_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas une couleur 2
                                        triangle15_1.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'on va tester maintenant la triangle blanche de gauche

            If trg3 = 1 Then
                For c = 1 To 61                         'l'objet triangle et l'objet droit sont de taille identique donc on va tester dans un carré     de 61 par 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' With the piece above a neighbour, side neighbours sit 30
                                    ' pixels left or right at the same height, exactly as in the
                                    ' other passes.
                                    If triangle15_1.Left - 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then      'la couleur située à gauche du triangle est une couleur 1 soit blanche
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1                                'le triangle droit de gauche est placé
                                        Else
                                            triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas à droite une couleur 1
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on va tester maintenant la triangle de droite

            If trg3 = 1 Then
                For f = 1 To 61                         'l'objet triangle et l'objet haut gauche sont de taille identique donc on va tester dans un carré     de 61 par 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle15_1.Left + 30 = ctrl3.Left And triangle15_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then      'la couleur à droite est une couleur 3 soit rouge
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1                                'le triangle droit de gauche est placé
                                        Else
                                            triangle15_1.Top = triangle15_2.Top          'la couleur n'est pas à droite une couleur 3
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on va vérifier si ily a un triangle livre non placé en forme de disposition 5

            For h = 1 To 61                         'l'objet triangle et l'objet1_1 sont de taille identique donc on va tester dans un carré      de 61 par 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                    triangle15_1.Enabled = True                  'ici test de forme piece 1 et +
                                    triangle15_1.Top = triangle15_2.Top          'la cause est qu'il y a deja un triangle de libre
                                    triangle15_1.Left = triangle15_2.Left
                                    triangle15_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '*********************************************************************************************************************************
            'apres avoir obtenu toute les couleurs , on va voir si tous les triangles sont placés
            If trg3 = 1 Then
                Dim calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The first exercise of this pass pairs the lower neighbour's number chiffre2h
                ' with the piece's bottom number chiffre1b.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first again, comparing chiffre2h with chiffre1b.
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
                    mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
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
                '*************************************************************************************************
                If trd3 = 1 Then
                    If operation = 1 Then                           'ICI On test si ily a deja un triangle droit de gauche de placé car le touch event est parti du haut droit du niveau 1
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
                        mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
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
                        mul = Int((2 * Rnd()) + 1)                          'multiplication avec la fonction rnd() au hasard pour donner plus de hasard qui affiche tantot 2x4 et tantot 4x2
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

                If trd3 = 0 Then                        'masquer la case de drte gauche si le triangle de droite gauche n'est pas placé
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then                            'masquer la case de haute gauche si le triangle de haute gauche n'est pas placé
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then                   'masquer la case total si na case droite gauche et haut non libéré
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then                                 'si c'est une activité de multiplication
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

        End If                          '******************************************************************************************************

        ' The counter rises once per release that snapped in any pass, however many exercises the
        ' window shows. A release that was sent back by a mismatch has already left through Exit
        ' Sub before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then        'et on termine ici si on a passé un triangle sur l'ensemble du tableau
            compteurtriangle = compteurtriangle + 1
            ' The integer counter is turned into text implicitly for the label.
            compteur.Text = compteurtriangle
        End If

        ' With no snap at all, the piece returns to the position of triangle15_2. Enabled is left
        ' as it was, so the piece can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then  'si aucune triangle est posé on repositionne la triangle du milieu
            triangle15_1.Top = triangle15_2.Top
            triangle15_1.Left = triangle15_2.Left
        End If
    End Sub
End Class
