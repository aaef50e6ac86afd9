Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Handles the release of tile 28. Three placements are tried in a fixed order: to the right of
    ''' a placed tile, then to its left, then above it. A placement opens one calculseul form with
    ''' up to three exercises and adds one to the counter. A colour mismatch, a taken cell or no
    ''' match sends the tile back to the position of triangle28_2.
    ''' </summary>
    Private Sub triangle28_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_1.MouseUpEvent
        ' Button code 2 is the right button. The numbered tile is hidden and its blank twin
        ' triangle28_2 is shown in front. Processing stops here.
        If e.button = 2 Then
            triangle28_1.Visible = False
            triangle28_2.Visible = True
            triangle28_2.BringToFront()
            Exit Sub
        End If


        ' Button code 1 is the left button, which clears _mouseDown. The rest of the handler runs
        ' for any button but the right one.
        If e.button = 1 Then

            _mouseDown = False
        End If

        ' These group flags are fields, not locals, so they are cleared on every release. Without
        ' this, a flag left over from an earlier drop would open a form or raise the counter
        ' again.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the numbers on tile 28's left, right and bottom sides. Each exercise pairs one
        ' of them with the side of a neighbour that faces it. chiffre1g faces a right side,
        ' chiffre1d faces a left side, and chiffre1b faces a top side.
        chiffre1g = 7 '(lors du glissement, les chiffres changent afin qu'ils se placent dans les bonnes cases (colonnes).
        chiffre1d = 1
        chiffre1b = 8

        ' Only even suffixes (_2, _4, _6) for indices 1 to 61 are scanned here; odd suffixes are
        ' left to the taken-cell scan further down.
        For a = 1 To 61 Step 1 'Grâce à cette boucle on parcourt tous les triangles côté gauche vers le haut (de la colonne gauche), 
            For b = 2 To 6 Step 2   'les traingles disparus.

                triangle = "triangle" & a & "_" & b
                ' Each of the 183 built names is compared with every control in Panel1. A name
                ' with no matching control is simply skipped.
                For Each ctrl In Panel1.Controls 'On teste pour chaque triangle s'il est sorti de place par rapport à son emplacement original.
                    If ctrl.Name = triangle Then 'On écrit un bloc de code s'appliquant seulement au triangle testé dans la boucle.
                        ' A disabled tile is one already placed on the board. Tiles whose top is
                        ' not above socle1.Top minus one tile height are left out of the search.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            '"And ctrl.Left < socle1.Left + 50 * incrément" Cette condition cherche les triangles situés uniquement dans la première colonne,
                            'mais ne permet pas d'englober celui placé en colonne 2 de la traingle28 lors d'une avancée à gauche. 

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is "coul" plus the name suffix plus a side letter. Mid from
                            ' position 9 drops the 8 letters of "triangle", so "triangle12_4"
                            ' gives "coul12_4d". couleur_triangle reads the shared couleur1 and
                            ' the code then tests the shared couleur.
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way. Tile 28 must sit 30 pixels
                            ' to the right of the placed tile at about the same height. Example:
                            ' ctrl.Left 100 and tile Left 137 give 137 - 130 = 7, which is
                            ' accepted. Tile Left 145 gives 15, which is ignored.
                            If triangle28_1.Top - ctrl.Top <= 10 And triangle28_1.Top - ctrl.Top >= -10 And
                                triangle28_1.Left - (ctrl.Left + 30) <= 10 And triangle28_1.Left - (ctrl.Left + 30) >= -10 Then

                                'if ctrl.Left + 30  =  triangle28_1.Left   alors on entre dans le bloc;

                                If couleur = 2 Or couleur = 4 Then 'La contrainte impose que les couleurs du triangle de droite et de la mauvaise case du alvatra virtuel soient idéntiques.

                                    ' Accepted colour codes depend on the side. A right side (d)
                                    ' needs 2 or 4, a left side (g) needs 3 or 4, and a top side
                                    ' (h) needs 1 or 4. Code 4 matches on every side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The side letter at the end of chiffre decides which result
                                    ' is read afterwards: chiffred for d, chiffreg for g, chiffreh
                                    ' for h.
                                    chiffrage()
                                    chiffre2d = chiffred '"chiffre2d" est la variable chiffre de droite du triangle28 que l'on extrait de la mauvaise case (dont le nom comporte le ctrl.name).
                                    ' The position is set exactly rather than left within the
                                    ' tolerance. The neighbour checks below compare with exact
                                    ' equality (Left + 30, Left - 30, Top + 53), so they depend on
                                    ' this.
                                    triangle28_1.Top = ctrl.Top 'Alors on déplace le triangle (28 pour suppression de bug affichage sur atterissage deuxieme case), sur la nouvelle case.
                                    triangle28_1.Left = ctrl.Left + 30 'Attention, ici on aligne le triangle sur la case de droite de la cellule ctrl.
                                    ' Disabling tile 28 makes it count as placed in later scans.
                                    ' It is also why the taken-cell scan below has to exclude
                                    ' triangle28_1 by name.
                                    triangle28_1.Enabled = False
                                    trg1 = 1 '"trg1" pour "triangle horizontal gauche 1".La condition 1 indique que ce triangle appartient au groupe 1.

                                Else
                                    ' On a colour mismatch the tile goes back to its twin's
                                    ' position. The handler ends here, so no form appears and the
                                    ' counter does not change.
                                    triangle28_1.Top = triangle28_2.Top   'Dans le cas contraire, le triangle28 est parti de la mauvaise case du alvatra,
                                    triangle28_1.Left = triangle28_2.Left ' alors on le repositionne sur sa sauvegarde (le triangle sans chiffre dont le nom est triangle28_2).
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This check runs only after a snap. A placed tile exactly 30 pixels to the right must
        ' show a left side of colour 3 or 4, facing tile 28's right side. A mismatch undoes the
        ' snap, re-enables the tile and ends the handler.
        If trg1 = 1 Then 'Si un triangle gauche a été traité(trg=1) alors il faut aussi traiter le triangle situé opposé. (Car il y aura recalcul des chiffres du triangle28).
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d 'Idem que précédement
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact comparison. It matches only because the snap above set the
                                ' coordinates exactly.
                                If triangle28_1.Left + 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then
                                    'NOTE: triangle28_1.left est plus petit que ctrl2.Left (car le triangle28 n'est pas encore entré dans la case!) En revanche, la condition suivante est forcément vraie!

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1 '"trd1" pour "triangle horizontal droit 1".
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        triangle28_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' A placed tile exactly 53 pixels lower at the same Left must show a top side of colour 1
        ' or 4. Its number goes in chiffre4h and is paired with chiffre1b.
        If trg1 = 1 Then 'Si un triangle gauche a été traité(trg=1) alors il faut aussi traiter le triangle situé opposé.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle28_1.Top + 53 = ctrl3.Top And triangle28_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1 '"trh1" pour "triangle horizontal haut 1" le suffixe 1 sert à indiquer que le triangle appartient au groupe 1.
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        triangle28_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Scans the odd suffixes (_1, _3, _5). If tile 28 now sits exactly on a placed
        ' odd-suffixed tile, the cell is taken and the drop is cancelled before any form or count.
        ' triangle28_1 has suffix 1 and is disabled after a snap, so without the name exclusion it
        ' would always find itself and cancel every drop.
        For h = 1 To 61 Step 1 'Pour corriger l'absence de positionement du triangle28 au point de départ de la seconde case.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls 'Série de condition pour mettre le triangle28 en mesure de revenir à sa place en cas d'abandon.

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then
                                'Ligne suivante: permet à triangle28 de revenir à sa place d'origine "si et seulement si" la colonne en cours appartient à la même ligne que la case 
                                'ou ctrl.name = triangle28_1.

                                triangle28_1.Enabled = True

                                triangle28_1.Top = triangle28_2.Top
                                triangle28_1.Left = triangle28_2.Left
                                triangle28_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Only one form can open per release. The left-side branch runs only when trg1 is 0, and
        ' the top branch only when trg1 and trg2 are both 0.
        If trg1 = 1 Then
            ' Field groups on the form: chiffre1, chiffre2 and signe1 hold the exercise that is
            ' always shown. chiffre3, chiffre4 and signe2 hold the side neighbour's exercise, and
            ' chiffre5, chiffre6 and signe3 hold the lower neighbour's exercise.
            Dim calcul As New calculseul()
            calcul.Show()

            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is never negative. With
                ' equal numbers, either order gives 0. Example: 3 and 8 are shown as "8 - 3".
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
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with even odds.
                ' Only the operand order of the product is random. Randomize reseeds the generator
                ' from the system timer.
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
                ' Division also puts the larger number first, so for positive numbers the quotient
                ' is at least 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' The second exercise is filled in only when the opposite side neighbour matched.
            ' Otherwise its boxes receive "/" placeholders further down.
            If trd1 = 1 Then


                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then 'On choisit des colonnes de telle façon que le plus grand chiffre soit le premier cité. Par contre, quand il s'agit de soustraire avec une retenue,
                    'On "recalibre" les nombres pour éviter une donnée de sorite négative.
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

            '****************************************************************************************************

            If trh1 = 1 Then 'Si triangle haut est entré avec condition alors l'affichage en calculseul s'effectue.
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

            '****************************************************************************************************

            If trd1 = 0 Then 'Ajout de condition pour remplacer les valeurs par défaut calculseul:
                ' Disabling resultat2 keeps the child from typing an answer to an exercise that
                ' has no numbers.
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

            ' With neither neighbour there is a single exercise, so the total box is also blanked
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            If chiffremultiple = 1 Then 'Si la question des productions de "table" a été validée, alors le symbole "x" est imposé et s'investit alors dans l'écran du calculseul
                'de manière automatique.
                calcul.m1.Text = nombrechiffre & " x"
                ' In table mode each exercise row gets nombrechiffre followed by " x". For
                ' example, nombrechiffre 7 gives "7 x". Only rows that hold an exercise receive
                ' it.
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

        ' The left-side placement is tried only when the right-side one did not snap. Tile 28
        ' lands 30 pixels left of a placed tile, takes that tile's left-side number (colour 3 or
        ' 4) and faces it with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1 'Grâce à cette boucle on parcourt tous les triangles côté droit vers le bas (de la colonne droite)
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'And triangle1.Right > socle1.Left + socle1.Width  Cette condition cherche les triangles situés uniquement dans la seconde colonne, 
                                'mais ne permet pas d'englober celui placé en colonne 3 de triangle28 lors d'une avancée à droite.

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10-pixel tolerance, but the target is ctrl.Left - 30.
                                ' Example: ctrl.Left 200 and tile Left 165 give 165 - 170 = -5,
                                ' which is accepted.
                                If triangle28_1.Top - ctrl.Top <= 10 And triangle28_1.Top - ctrl.Top >= -10 And
                                   triangle28_1.Left - (ctrl.Left - 30) <= 10 And triangle28_1.Left - (ctrl.Left - 30) >= -10 Then

                                    'Ligne suivante: pour l'avancée droite triangle28_1.Left = ctrl.Left - 30 = chiffre2 (celui de gauche) alors on entre dans le bloc. Le triangle28 vient avancer sur la droite de la mauvaise case. 
                                    '"chiffre2g" est la variable chiffre de gauche du triangle28 que l'on extrait de la mauvaise case (dont le nom comporte le ctrl.name).

                                    If couleur = 3 Or couleur = 4 Then 'La contrainte impose que les couleurs du triangle de gauche et de la mauvaise case du alvatra virtuel soient idéntiques.

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_1.Top = ctrl.Top 'Alors on déplace le triangle (28 pour suppression de bug affichage sur atterissage deuxieme case), sur la nouvelle case.
                                        triangle28_1.Left = ctrl.Left - 30 'L'avancée sur la droite nécessite (en plus des conditions associées à ctrl) que le triangle vienne aussi se placer sur la droite du triangle gauche. D'où triangle28_1.Left = ctrl.Left - 30
                                        triangle28_1.Enabled = False
                                        trg2 = 1 '"trg2" pour "triangle horizontal gauche 2". Ici le suffixe deux sert à ce que le triangle appartienne au groupe 2 (idem ci-dessous, donc)
                                        gauche = 1 ' le boolean gauche=1 indique que l'avancée est vers la gauche.

                                    Else
                                        triangle28_1.Top = triangle28_2.Top                  'Dans le cas contraire, le triangle28 est parti de la mauvaise case du alvatra,
                                        triangle28_1.Left = triangle28_2.Left 'alors on le repositionne sur sa sauvegarde(AlvaTra sans chiffre, dont le nom est triangle28_2).
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' A placed tile exactly 30 pixels to the left must show a right side of colour 2 or 4.
            ' Its number goes in chiffre3d and is paired with chiffre1g.
            If trg2 = 1 Then 'Si un triangle gauche a été traité(trg=1) alors il faut aussi traiter le triangle situé opposé. (Car il y aura recalcul des chiffres du triangle28).
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d 'Idem que précédement
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle28_1.Left - 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1 '"trd2" pour "Triangle Horizontal Droit 2".
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same bottom-neighbour check as in the first group, filling chiffre4h and setting
            ' trh2.
            If trg2 = 1 Then 'Si un triangle gauche a été traité(trg=1) alors il faut aussi traiter le triangle situé opposé. (Car on revient recalculer les chiffres du triangle28 au passage).
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle28_1.Top + 53 = ctrl3.Top And triangle28_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1 '"trh2" pour "triangle horizontal haut 2" Le suffixe 2 sert à indiquer que le triangle appartient au groupe 2.
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The taken-cell scan is repeated because tile 28 has just moved to a different spot.
            For h = 1 To 61 Step 1 'Pour corriger l'absence de positionement du triangle28 au point de départ de la seconde case.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls 'Série de condition(identique au point précédent) pour mettre le triangle28 en mesure de revenir à sa place en cas d'abandon.

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then

                                    triangle28_1.Enabled = True

                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    triangle28_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the left-side placement: chiffre2g with chiffre1d first, then chiffre3d
            ' with chiffre1g when trd2 is set.
            If trg2 = 1 Then ' Si trg a été traité alors on affiche le calcul que nous avons recalculé. Il est en format calculseul.

                Dim calcul2 As New calculseul()
                calcul2.Show()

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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                If trd2 = 0 Then 'Ajout de condition pour remplacer les valeurs par défaut calculseul:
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

                If chiffremultiple = 1 Then 'Si la question des productions de "table" a été validée, alors le symbole "x" est imposé et s'investit alors dans l'écran du calculseul
                    'de manière automatique.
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

        ' The top placement is tried only when neither side snapped. Tile 28 lands 53 pixels above
        ' a placed tile and takes that tile's top-side number (colour 1 or 4), which is shown
        ' against chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1 'Grâce à cette boucle, on parcourt tous les triangles haut vers la gauche.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'And triangle1.Top < tapisinsc.Bottom Cette condition cherche les triangles situés uniquement dans la deuxieme ligne de haut, 
                                'mais ne permet pas d'englober celui placé en colonne 3 de triangle28 lors d'une avancée à droite. 

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The expression Top - ctrl.Top + 53 stays within ±10 when the
                                ' tile's Top is close to ctrl.Top - 53, meaning the tile lies
                                ' above the placed one. Example: ctrl.Top 300 and tile Top 250
                                ' give 250 - 300 + 53 = 3, which is accepted.
                                If triangle28_1.Top - ctrl.Top + 53 <= 10 And triangle28_1.Top - ctrl.Top + 53 >= -10 And triangle28_1.Left - ctrl.Left <= 10 And triangle28_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle28_1.Top = ctrl.Top - 53
                                        triangle28_1.Left = ctrl.Left
                                        triangle28_1.Enabled = False
                                        trg3 = 1 '"trg3" pour "triangle haut 3". Le 3 appartient aux triangles du bas. (ils n'appartenaient qu'au deuxieme groupe)
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a top snap, a placed tile exactly 30 pixels to the left must show a right side
            ' of colour 2 or 4. Its number goes in chiffre3d and is shown against chiffre1g.
            If trg3 = 1 Then 'Idem que celui "trg1=1"
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d 'Idem que précédement
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle28_1.Left - 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1 '"trd3" pour "triangle droit 3" idem que le deux! (mais en groupe 3 )
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed tile exactly 30 pixels to the right must show a left side of colour 3 or 4.
            ' Otherwise the top placement is undone and the handler ends.
            If trg3 = 1 Then 'Si un triangle gauche a été traité(trg=1) alors il faut aussi traiter le triangle situé opposé.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle28_1.Left + 30 = ctrl3.Left And triangle28_1.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1 '"trd3" pour "triangle droit 3" idem que le deux! (mais en groupe 3 )
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same taken-cell scan, repeated for the spot reached by the top placement.
            For h = 1 To 61 Step 1 'Pour corriger l'absence de positionement du triangle28 au point de départ de la seconde case.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls 'Série de condition pour mettre le triangle28 en mesure de revenir à sa place en cas d'abandon.

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then
                                    'Ligne suivante: permet à triangle28 de revenir à sa place d'origine "si et seulement si" la colonne en cours appartient à la même ligne que la case
                                    'ou ctrl.name = triangle28_1.
                                    triangle28_1.Enabled = True

                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    triangle28_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '****************************************************************************************************

            If trg3 = 1 Then 'Si triangle haut est entré avec condition alors l'affichage en calculseul s'effectue.
                ' Form for the top placement: chiffre2h with chiffre1b first, then chiffre3d with
                ' chiffre1g when trd3 is set.
                Dim calcul3 As New calculseul()
                calcul3.Show()

                If operation = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                '****************************************************************************************************

                If trh3 = 1 Then 'Si triangle haut est entré avec condition alors l'affichage en calculseul s'effectue.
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
                        mul = Int(2 * Rnd() + 1)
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
                '****************************************************************************************************

                If trd3 = 0 Then 'Ajout de condition pour remplacer les valeurs par défaut calculseul:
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

                If chiffremultiple = 1 Then 'Si la question des productions de "table" a été validée, alors le symbole "x" est imposé et s'investit alors dans l'écran du calculseul
                    'de manière automatique.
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

        ' The three branches exclude each other, so the counter rises by exactly one for each
        ' successful placement and never by more.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'Si au moins l'une de ces trois conditions est respectée alors:
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' When nothing snapped, the tile returns to its twin's position without a form or a count.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_1.Top = triangle28_2.Top
            triangle28_1.Left = triangle28_2.Left
        End If


    End Sub


End Class
