Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs when the player releases triangle13_5 after a drag. It tries three ways to attach the
    ''' piece to a piece already placed: 30 px to the right of it, 30 px to the left of it, or 53 px
    ''' above it. The first way that succeeds opens one calculseul window. A wrong colour, an
    ''' occupied spot or no match sends the piece back to triangle13_2's position. Every Exit Sub
    ''' below leaves without opening a window and without touching compteur.
    ''' </summary>
    Private Sub triangle13_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_5.MouseUpEvent

        Dim calcul, calcul1, calcul2 As calculseul

        ' The button codes follow the ActiveX mouse convention: 2 is the right button and 1 is the
        ' left. A right click swaps this piece for triangle13_6.
        If e.button = 2 Then
            triangle13_5.Visible = False 'si on clique sur le clic droit
            triangle13_6.Visible = True 'on fait apparaitre le triangle 5 avec ses deux couleurs
            ' BringToFront keeps triangle13_6 drawn above any piece it overlaps in Panel1.
            triangle13_6.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            _mouseDown = False 'on remet mousedown à false pour stopper le mouvement du triangle 5
        End If

        ' These flags are shared fields, so all nine are cleared before every drop. Otherwise a
        ' success from an earlier drop would open an exercise again or raise the counter. Suffix 1
        ' belongs to the right-of pass, 2 to the left-of pass and 3 to the above pass.
        trg1 = 0 'trg = 1 si le triangle 5 est bien placé a gauche
        trd1 = 0 'trd = 1 si le triangle 5 est bien placé a droite
        trh1 = 0 'trh = 1 si le triangle 5 est bien placé en haut 
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed edge numbers of this piece. chiffre1g is paired with a neighbour's d
        ' edge, chiffre1d with a g edge, and chiffre1b with an h edge.
        chiffre1g = 9
        chiffre1d = 7
        chiffre1b = 4

        '****************************************************** On verifie si le premier triangle est placé à gauche **************************************************

        For a = 1 To 61 Step 1 'a correspond aux premiers chiffres

            ' Only suffixes 2, 4 and 6 are scanned as neighbours, for rows 1 to 61. That makes 183
            ' names, each compared against every control directly inside Panel1, so controls
            ' nested in other containers are never matched.
            For b = 2 To 6 Step 2 'b correspond aux deuxieme chiffres

                ' The scan does not stop at the first match. A later matching name would overwrite
                ' the stored number and snap the piece again.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the marker of a piece already placed on the board.
                        ' The first neighbour must also have its top more than one triangle1_1
                        ' height above socle1's top; lower pieces are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then ' on verifie si un premier triangle est present au dessus du socle one

                            ' Mid from position 9 drops the 8-letter "triangle" prefix and keeps
                            ' the rest, so triangle1_2 gives "coul1_2d". couleur1 must be set
                            ' before couleur_triangle is called, and couleur is tested right after
                            ' it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" '"coul2d" pour triangle1_2

                            couleur_triangle() ' on va lui verifié de quelle couleur est le triangle

                            ' This is a tolerance snap: the drop counts if this piece lies within
                            ' 10 px, inclusive, of the spot 30 px right of ctrl at the same Top.
                            ' For example, with ctrl at Left 100 and Top 50, any drop with Left
                            ' 120 to 140 and Top 40 to 60 qualifies.
                            If (triangle13_5.Top - ctrl.Top <= 10 And triangle13_5.Top - ctrl.Top >= -10) And (triangle13_5.Left - (ctrl.Left + 30) <= 10 And triangle13_5.Left - (ctrl.Left + 30) >= -10) Then 'on verifie si le triangle 5 est place a gauche du premier triangle

                                ' Colour code 4 is accepted on every edge, and a d edge also
                                ' accepts 3. Any other code counts as a mismatch and sends the
                                ' piece back at once.
                                If couleur = 3 Or couleur = 4 Then ' si oui, on verifie si le triangle correspond au niveau facile ou facile-moyen

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" ' le chiffre que l'on recupere avec la fonction chiffrage dépend de la ligne du triangle

                                    ' chiffre holds the same name as couleur1, so the value read
                                    ' from chiffred afterwards belongs to this neighbour's d edge.
                                    chiffrage() ' on fera ligne=a et niveau a 4 pour triangle2_2, ligne=a et niveau=3 pour triangle1_1

                                    chiffre2d = chiffred 'ce premier chiffre servira de premier chiffre si le triangle 5 est placé à gauche du deuxieme triangle

                                    ' Snapping to exact coordinates matters, because the later
                                    ' neighbour and occupancy checks compare Left and Top with =,
                                    ' not with a tolerance.
                                    triangle13_5.Top = ctrl.Top 'si confirmé, le triangle 5 se place à gauche du premier triangle
                                    triangle13_5.Left = ctrl.Left + 30

                                    ' Disabling the piece stops further dragging. It also makes
                                    ' the piece count as placed in the scans run for other pieces.
                                    triangle13_5.Enabled = False 'une fois le triangle placé, on désactive le triangle pour empècher que l'on puisse le replacer
                                    trg1 = 1 'on met a true pour indiquer que le triangle est bien placé à gauche

                                Else

                                    ' triangle13_2's position is the start spot used throughout.
                                    ' The Exit Sub skips both the exercise and the counter.
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left 'si il est placé sur le premier triangle, alors il revient à son emplacement

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next

        '****************************************************** On verifie si le deuxieme triangle est placé à gauche **************************************************

        If trg1 = 1 Then 'la boucle est effectuée si le triangle1 est bien placé à gauche
            ' This runs only after a snap, so positions are exact. A second neighbour must sit
            ' exactly 30 px to the right at the same Top.
            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the first scan, no socle1 height limit applies to the second
                            ' and third neighbours.
                            If ctrl2.Enabled = False Then ' on verifie si un deuxieme triangle est present à droite du triangle au dessus du socle one

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" '"coul2g" pour triangle1_2

                                couleur_triangle()

                                If (triangle13_5.Left + 30) = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then 'on verifie si le triangle 5 est place a gauche du deuxieme triangle

                                    ' A g edge matches colour codes 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        chiffre3g = chiffreg 'ce deuxieme chiffre servira de deuxieme chiffre si le triangle 5 est placé à gauche du deuxieme triangle

                                        ' A second matching neighbour only adds a row to the
                                        ' exercise; it does not move the piece.
                                        trd1 = 1 'n'empeche pas au triangle 5 d'etre place a droite du deuxieme triangle 

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left 'si il est placé sur le premier triangle, alors il revient à son emplacement
                                        ' Re-enabling undoes the Enabled = False set at the snap,
                                        ' so the piece can be dragged again from its start spot.
                                        triangle13_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next

        End If

        '****************************************************** On verifie si le troisème triangle est placé en haut **************************************************


        If trg1 = 1 Then

            ' The third neighbour is a placed piece exactly 53 px lower (Top + 53) at the same
            ' Left. It is matched on its h edge with codes 1 or 4, and its number is paired with
            ' chiffre1b.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'on verifie si un troisemme triangle est present en haut du triangle1

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If (triangle13_5.Top + 53) = ctrl3.Top And triangle13_5.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        triangle13_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next

            Next

        End If


        '****************************************************** On verifie qu'aucun autre triangle n'occupe deja la place du triangle 5


        For h = 1 To 61 Step 1

            ' Odd suffixes 1, 3 and 5 are checked here. triangle13_5 has suffix 5, so its own name
            ' must be excluded, or it would always find itself at its own position.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then ' on verifie si ce triangle est deja place
                            ' This check runs after the neighbour scans, so a spot whose colours
                            ' match can still be refused when another placed piece already sits
                            ' there.
                            If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then

                                triangle13_5.Enabled = True
                                triangle13_5.Top = triangle13_2.Top
                                triangle13_5.Left = triangle13_2.Left
                                triangle13_5.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next

        Next

        '****************************************************** On verifie trg1, si il est à 1, celà veut dire que l'on active l'operation **************************************************
        If trg1 = 1 Then 'si trg1=1, 

            ' Show is not modal, so this handler keeps filling the fields after the window
            ' appears, and the player can go on dragging pieces.
            calcul = New calculseul()
            calcul.Show() 'on fait apparaiter l'operation

            ' operation picks the exercise type for all three rows. For any value other than 1 to
            ' 4, a row's operand and sign fields are left as calculseul created them.
            If operation = 1 Then 'si operation = 1 alors c'est une addition

                calcul.chiffre1.Text = chiffre2d 'chiffre2D est egal au chiffre non encore recupéré
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then 'si operation=2 c'est une soustraction

                ' The larger number goes first so that a difference is never negative. On a tie,
                ' this piece's chiffre1g goes first. For example, chiffre2d 5 against chiffre1g 9
                ' shows 9 - 5.
                If chiffre2d > chiffre1g Then 'on verifie quel est le chiffre le plus grand pour le placer en premiere valeur pour que le calcul puisse etre fait

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then 'si operation est a 3 alors c'est une multiplication

                ' Randomize reseeds from the system timer. Rnd returns a value from 0 up to but
                ' not including 1, so Int(2 * Rnd() + 1) is 1 or 2 with about even odds; this only
                ' decides which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1) 'au vu de la valeur de mul, on place le premier chiffre sur le signe de multiplication

                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"


            ElseIf operation = 4 Then 'si operation est à 4 alors c'est une division

                ' The same ordering as subtraction puts the larger number as the dividend.
                If chiffre2d > chiffre1g Then 'on verifie le chiffre le plus grand pour placer le premier chiffre au dessus de la division

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' Each row pairs a neighbour's facing edge with this piece's edge. Row 2 here uses
            ' chiffre3g with chiffre1d.
            If trd1 = 1 Then 'si le deuxieme chiffre est placé à gauche du triangle 5, alors un second argument est necessaire pour le calcul

                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g 'le second argument est le second chiffre récupéré
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then 'on verifie quel chiffre est le plus grand pour le placer au premier chiffre

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'si mul=1 alors le premier chiffre est celui situé au dessus du signe de multiplication

                    If mul = 1 Then

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then 'on verifie quel chiffre est le plus grand pour le placer au premier chiffre
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then 'si le troisemme chiffre est present en haut du triangle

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

                    If chiffre4h > chiffre1b Then 'si le deuxieme chiffre est plus grand que le trosieme chiffre
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' Unused rows show "/" and their answer boxes are disabled, so nothing can be typed
            ' there.
            If trd1 = 0 Then 'si aucun triangle n'est à droite

                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then 'si aucun triangle n'est en haut

                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' The total box is only needed when at least two rows are in use.
            If trd1 = 0 And trh1 = 0 Then 'si le triangle 5 est seul

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple = 1, each operand in use gets a multiplier prefix; for example,
            ' nombrechiffre 3 gives "3 x". Rows 2 and 3 get the prefix only when their neighbour
            ' exists.
            If chiffremultiple = 1 Then 'si c'est le facile-moyen, alors on fait apparaitre les signes de multiplication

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

        '****************************************************** On verifie si le premier triangle est à droite du triangle 5 **************************************************

        If trg1 = 0 Then 'si le triangle 5 est n'est pas à gauche d'un triangle, alors la boucle démarre afin de voir si le triangle 5 est placé à droite d'un triangle

            ' The second pass runs only when the first found no anchor. Here the piece snaps 30 px
            ' left of a placed piece, so chiffre1d meets that piece's g edge.
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then ' on verifie si un premier triangle est present au dessus du socle one

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" '"coul2g" pour triangle1_2

                                couleur_triangle()

                                ' This is the same ±10 px window, now centred on ctrl.Left - 30.
                                ' For example, ctrl at Left 100 accepts a Left of 60 to 80.
                                If (triangle13_5.Top - ctrl.Top <= 10 And triangle13_5.Top - ctrl.Top >= -10) And (triangle13_5.Left - (ctrl.Left - 30) <= 10 And triangle13_5.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg 'ce deuxème chiffre devient le deuxieme chiffre du calcul correspondant au triangle5 à gauche de ce triangle1

                                        triangle13_5.Top = ctrl.Top
                                        triangle13_5.Left = ctrl.Left - 30

                                        triangle13_5.Enabled = False
                                        trg2 = 1

                                        gauche = 1

                                    Else

                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next

            Next


            '****************************************************** On verifie si le deuxieme triangle est placé à droite **************************************************

            If trg2 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' on verifie si un deuxieme triangle est present à droite du triangle au dessus du socle one

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" '"coul2d" pour triangle1_2

                                    couleur_triangle()

                                    ' The second neighbour in this pass lies exactly 30 px further
                                    ' left and is matched on its d edge (codes 3 or 4). chiffre3d
                                    ' is then paired with chiffre1g.
                                    If (triangle13_5.Left - 30) = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then 'on verifie si le triangle 5 est place a gauche du deuxieme triangle

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred 'ce deuxieme chiffre servira de deuxieme chiffre si le triangle 5 est placé à gauche du deuxieme triangle

                                            trd2 = 1 'n'empeche pas au triangle 5 d'etre place au demssus du deuxieme triangle 

                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            '****************************************************** On verifie si le troisème triangle est placé en haut **************************************************

            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'on verifie si un troisemme triangle est present en haut du triangle1

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If (triangle13_5.Top + 53) = ctrl3.Top And triangle13_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If

            '****************************************************** On verifie qu'aucun autre triangle n'occupe deja la place du triangle 5

            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then ' on verifie si ce triangle est deja place
                                If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then

                                    triangle13_5.Enabled = True
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left
                                    triangle13_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            '****************************************************** On verifie trg2, si il est à 1, celà veut dire que l'on active l'operation **************************************************

            If trg2 = 1 Then
                ' The exercise layout matches the first pass, with chiffre2g against chiffre1d in
                ' row 1.
                calcul1 = New calculseul()
                calcul1.Show() 'on fait apparaiter l'operation

                If operation = 1 Then 'si operation = 1 alors c'est une addition

                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then 'on verifie quel est le chiffre le plus grand pour le placer en premiere valeur pour que le calcul puisse etre fait
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"

                ElseIf operation = 3 Then 'si operation est a 3 alors c'est une multiplication

                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'au vu de la valeur de mul, on place le premier chiffre sur le signe de multiplication

                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"

                ElseIf operation = 4 Then 'si operation est à 4 alors c'est une division

                    If chiffre2g > chiffre1d Then 'on verifie le chiffre le plus grand pour placer le premier chiffre au dessus de la division
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'au vu de la valeur de mul, on place le premier chiffre sur le signe de multiplication

                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'au vu de la valeur de mul, on place le premier chiffre sur le signe de multiplication

                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then

                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        '*************Deuxieme triangle à gauche****************

        If trg1 = 0 And trg2 = 0 Then

            ' The third pass runs only when neither side snap happened. Here the piece snaps 53 px
            ' above a placed piece, and that piece's h edge is paired with chiffre1b.
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then ' on verifie si un premier triangle est present au dessus du socle one

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" '"coul2h" pour triangle1_2

                                couleur_triangle()

                                ' Keeping Top - ctrl.Top + 53 within ±10 means Top lies within 10
                                ' px of ctrl.Top - 53, and Left must lie within 10 px of
                                ' ctrl.Left. For example, ctrl at Top 200 accepts a Top of 137 to
                                ' 157.
                                If (triangle13_5.Top - ctrl.Top + 53 <= 10 And triangle13_5.Top - ctrl.Top + 53 >= -10) And (triangle13_5.Left - ctrl.Left <= 10 And triangle13_5.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'la couleur est couleurh

                                        chiffrage()

                                        chiffre2h = chiffreh 'au vu des deux triangles, le chiffre2 du calcul est ce chiffreh 
                                        triangle13_5.Top = ctrl.Top - 53
                                        triangle13_5.Left = ctrl.Left

                                        triangle13_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next


            '****************************************************** On verifie si le troisemme triangle est placé à gauche **************************************************

            If trg3 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' on verifie si un deuxieme triangle est present à droite du triangle au dessus du socle one

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" '"coul2d" pour triangle1_2

                                    couleur_triangle()

                                    ' In this pass the second neighbour is a piece exactly 30 px
                                    ' to the left, matched on its d edge.
                                    If (triangle13_5.Left - 30) = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then 'on verifie si le triangle 5 est place a gauche du deuxieme triangle

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred 'ce deuxieme chiffre servira de deuxieme chiffre si le triangle 5 est placé à gauche du deuxieme triangle

                                            trd3 = 1 'n'empeche pas au triangle 5 d'etre place au demssus du deuxieme triangle 

                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            '****************************************************** On verifie si un troisemme triangle est à droite **************************************************

            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'on verifie si un troisemme triangle est present à droite du triangle 5

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' This looks for a piece exactly 30 px to the right at the
                                    ' same Top, accepting colour codes 2 or 4.
                                    If (triangle13_5.Left + 30) = ctrl3.Left And triangle13_5.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            '****************************************************** On verifie qu'aucun autre triangle n'occupe deja la place du triangle 5 **************************************************

            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then ' on verifie si ce triangle est deja place
                                If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then

                                    triangle13_5.Enabled = True
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left
                                    triangle13_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            '****************************************************** On verifie trg3, si il est à 1, celà veut dire que l'on active l'operation **************************************************

            If trg3 = 1 Then

                ' Row 1 here pairs chiffre2h with chiffre1b.
                calcul2 = New calculseul()
                calcul2.Show() 'on fait apparaiter l'operation

                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'au vu de la valeur de mul, on place le premier chiffre sur le signe de multiplication

                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = ":"
                End If

                If trd3 = 1 Then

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
                        mul = Int((2 * Rnd()) + 1) 'au vu de la valeur de mul, on place le premier chiffre sur le signe de multiplication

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
                If trh3 = 1 Then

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
                        mul = Int((2 * Rnd()) + 1) 'au vu de la valeur de mul, on place le premier chiffre sur le signe de multiplication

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

                If trd3 = 0 Then

                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '************************.On revient la où le triangle 5 est seul

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' At most one of trg1, trg2 and trg3 can be 1 per drop, because each later pass runs
            ' only when the earlier ones found nothing. So compteur rises by exactly one for each
            ' successful drop.
            compteurtriangle += 1 'si un triangle a été engrainé, alors on met +1 au compteur devant la gouttière
            compteur.Text = compteurtriangle
        End If

        ' This is reached without a snap when no placed piece lay inside any snap window, so
        ' nothing earlier has moved the piece back.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'si le triangle n'est pas empilé, le triangle revient à son point de départ
            triangle13_5.Top = triangle13_2.Top
            triangle13_5.Left = triangle13_2.Left
        End If

    End Sub
End Class
