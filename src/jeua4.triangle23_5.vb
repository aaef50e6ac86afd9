Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle23_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_5.MouseUpEvent
        ' A right release swaps in triangle23_6, and the handler leaves. The hidden triangle23_5 is
        ' not tested and cannot snap.
        If e.button = vbRightButton Then
            triangle23_5.Visible = False
            triangle23_6.Visible = True
            triangle23_6.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a right release leaves it as it was.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        ' These flags are not local, so they are cleared on every release. A value left from an
        ' earlier drop would otherwise open the window or raise the counter with nothing placed.
        ' trgN marks a snap in pass N; trdN and trhN mark the second and third neighbours found in
        ' that pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0


        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' on teste bien le triangle corrspondant aux chiffres proposés.
        chiffre1g = 8
        ' Pairings in the window: chiffre1g goes with a "d" value from the piece on the left,
        ' chiffre1d with a "g" value from the piece on the right, and chiffre1b with an "h" value
        ' from the piece below.
        chiffre1d = 3
        chiffre1b = 7

        ' Calcul à gauche
        For a = 1 To 61
            ' Each pass walks the names triangle1_2 to triangle61_6 with even suffixes and rescans
            ' Panel1.Controls for each one, 183 scans per pass. A piece named outside that range
            ' is never a candidate.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces whose Top lies above socle1.Top less one
                        ' triangle1_1 height are candidates. Anything at or below that line is
                        ' ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle" and keeps the
                            ' rest, so "triangle14_2" gives "coul14_2d". The final letter chooses
                            ' which side's colour is read.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            ' couleur is tested right after this call, so couleur_triangle has to
                            ' leave in it the value for the name now in couleur1.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the candidate, at the same Top. With ctrl.Left = 100 and
                            ' ctrl.Top = 200, Left from 120 to 140 and Top from 190 to 210 snap to
                            ' Left 130, Top 200.
                            If (triangle23_5.Top - ctrl.Top <= 10 And triangle23_5.Top - ctrl.Top >= -10 And triangle23_5.Left - (ctrl.Left + 30) <= 10 And triangle23_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Each side accepts its own value plus 4: 3 or 4 on the "d" side,
                                ' 1 or 4 on the "g" side, 2 or 4 on the "h" side. So 4 passes on
                                ' every side.
                                If couleur = 3 Or couleur = 4 Then ' le test de la couleur, pour chaque triangle, élimine  une bonne partie des cas. ensuite c'est pour dégrossir ! 
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d" ' chiffre à placer dans le triangle23_5

                                    '  position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                    chiffrage()
                                    ' The value is copied out at once, before later checks call
                                    ' chiffrage again.
                                    chiffre2d = chiffred
                                    triangle23_5.Top = ctrl.Top
                                    triangle23_5.Left = ctrl.Left + 30
                                    ' Every scan in this handler treats a disabled piece as
                                    ' placed, including the taken-spot check further down.
                                    triangle23_5.Enabled = False

                                    ' The scan does not stop after a snap. Remaining candidates
                                    ' are tested against the new position, so one near it with a
                                    ' wrong colour can still send the piece back. trg1 decides
                                    ' whether the neighbour checks and the window follow.
                                    trg1 = 1

                                Else
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    ' A wrong colour ends the whole handler: no window, no
                                    ' counter, and no later candidate is looked at.
                                    Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' vérification des autres triangles(à droites
        If trg1 = 1 Then
            ' couleur du triangle à droite
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                ' Equality is exact because triangle23_5 now sits on snapped
                                ' coordinates, so a neighbour one pixel off the grid is not found.
                                ' With triangle23_5 at Left 130, Top 200, the piece must be at
                                ' Left 160, Top 200.
                                If (triangle23_5.Left + 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top) Then
                                    If couleur = 1 Or couleur = 4 Then  ' le test de la couleur, pour chaque triangle, élimine  une bonne partie des cas. ensuite c'est pour dégrossir ! 
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"

                                        'position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        ' Re-enabling undoes the disable done when snapping, so
                                        ' the piece sent back to triangle23_2's position no longer
                                        ' counts as placed.
                                        triangle23_5.Enabled = True
                                        Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If


        ' le triangle à droite est grisé et la couleur est bonne. il faut qu'il soit resitué sous le curseur
        If trg1 = 1 Then

            ' couleur du triangle en haut
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()
                                ' The lower neighbour must sit exactly 53 pixels below, at the
                                ' same Left.
                                If (triangle23_5.Top + 53 = ctrl3.Top And triangle23_5.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then ' le test de la couleur, pour chaque triangle, élimine  une bonne partie des cas. ensuite c'est pour dégrossir ! 
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"

                                        'position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        triangle23_5.Enabled = True
                                        Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If

        ' Réinitialisation du triangle23_5 avec un triangle vierge s'il est déjà placé ou indication de la panneau des résultats s'il est bien placé
        ' le triangle important occupe une position exacte mais à l'interieur d'un triangle en place;

        For h = 1 To 61
            ' Only suffixes 1, 3 and 5 are checked here, not the 2, 4, 6 used for neighbours. A
            ' disabled piece of this group at exactly the snapped Top and Left means the spot is
            ' already taken.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle23_5 is itself disabled once snapped, and its name is among
                            ' those scanned (h = 23, i = 5). Without the name test it would always
                            ' match its own position and send itself back.
                            If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then ' le dernier test est un cas bizarre, très rare, 


                                triangle23_5.Enabled = True 'je change le triangle30_5 dès que le triangle control est positionné sous le triangle control

                                triangle23_5.Top = triangle23_2.Top
                                triangle23_5.Left = triangle23_2.Left
                                triangle23_5.Enabled = True

                                ' Leaving here skips both the window and the counter, so a drop
                                ' onto a taken spot has no effect on either.
                                Exit Sub ' remet le triangle23_5 à vierge lorsqu'il est en place

                            End If
                        End If
                    End If
                Next
            Next
        Next

        '  le triangle num triangle23_5 ne peut se déplacer que dans le sens des chiffres décroissants vers la droite, qui sont pris en comptes. 
        ' Si tous les triangles du bas sont occupés, il apparait que ce triangle a determiné la bonne place du triangle à droite ou qu'il a determiné un mauvais placement

        If trg1 = 1 Then

            ' Each successful drop opens a new calculseul window; nothing here closes an earlier
            ' one.
            Dim calcul As New calculseul
            calcul.Show()
            ' Only operation 1 to 4 fills the first row. Any other value leaves chiffre1, chiffre2
            ' and signe1 as calculseul created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' The larger value goes first so the difference is not negative: 5 and 8 show
                    ' as "8 - 5". On equal values the else branch puts chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g

                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then

                        ' Randomize reseeds from the system timer before each draw.
                        Randomize()
                        ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3), and Int gives 1 or 2
                        ' with even chance. The factor order is shuffled for each row separately.
                        mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2d
                            calcul.chiffre2.Text = chiffre1g
                        Else
                            calcul.chiffre1.Text = chiffre1g
                            calcul.chiffre2.Text = chiffre2d

                        End If
                        calcul.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' As for subtraction, the larger value is the dividend: 3 and 8 show
                            ' as "8 : 3".
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g

                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3g
                                calcul.chiffre4.Text = chiffre1d
                            Else
                                calcul.chiffre3.Text = chiffre1d
                                calcul.chiffre4.Text = chiffre3g

                            End If
                            calcul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If


            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h

                            End If
                            calcul.signe3.Text = "x"
                        Else
                            If operation = 4 Then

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
                    End If
                End If
            End If


            ' A row with no neighbour shows "/", and its answer box is disabled so nothing can be
            ' typed there.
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
            ' The total stays open when at least one extra row is filled. Only a lone first row
            ' disables it.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled operand label gets the nombrechiffre prefix,
            ' so 4 gives "4 x". Rows marked "/" get none.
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


        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If trg1 = 0 Then ' on refait la même chose à gauche si le triangle23_5 n'a rien trouvé de valable à droite ou s'il a trouvé quelque chose de mauvais à droite

            ' Calcul à gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Pass 2 runs only when pass 1 snapped nothing and did not leave
                                ' early. It places triangle23_5 left of a piece and reads that
                                ' piece on its "g" side.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' Mirror of the first pass: the spot is 30 pixels left of the
                                ' candidate. With ctrl.Left = 100, a Left from 60 to 80 snaps to
                                ' 70.
                                If (triangle23_5.Top - ctrl.Top <= 10 And triangle23_5.Top - ctrl.Top >= -10 And triangle23_5.Left - (ctrl.Left - 30) <= 10 And triangle23_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then  ' le test des couleurs en première étape après le test des emplacements est un facteur d'élimination des cas. Ensuite il faut déterminer les chiffres. 
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g" ' chiffre à placer dans le triangle23_5

                                        '  position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_5.Top = ctrl.Top
                                        triangle23_5.Left = ctrl.Left - 30

                                        triangle23_5.Enabled = False

                                        trg2 = 1 ' valide le triangle contrl trouvé
                                        ' This handler sets gauche only here, after a snap to the
                                        ' left of a piece.
                                        gauche = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' vérification des autres triangles(à droites
            If trg2 = 1 Then
                ' couleur du triangle à droite
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    ' In pass 2 the second neighbour is the piece 30 pixels to the
                                    ' left, read on its "d" side and shown against chiffre1g.
                                    If (triangle23_5.Left - 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then ' le test des couleurs en première étape après le test des emplacements est un facteur d'élimination des cas. Ensuite il faut déterminer les chiffres. 
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"

                                            'position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            If trg2 = 1 Then
                ' le triangle à droite est grisé et la couleur est bonne. il faut qu'il soit resitué sous le curseur


                ' couleur du triangle en haut
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()
                                    If (triangle23_5.Top + 53 = ctrl3.Top And triangle23_5.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then ' le test des couleurs en première étape après le test des emplacements est un facteur d'élimination des cas. Ensuite il faut déterminer les chiffres. 
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"

                                            'position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            'Réinitialisation du triangle23_5 avec un triangle vierge s'il est déjà placé ou indication de la panneau des résultats s'il est bien placé
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then ' le dernier test est un cas bizarre, très rare, 
                                    triangle23_5.Enabled = True 'je change le triangle23_5 dès que le triangle control est positionné sous le triangle control
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    triangle23_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '  le triangle num triangle23_5 ne peut se déplacer que dans le sens des chiffres décroissants vers la droite, qui sont pris en comptes. 
            ' Si tous les triangles du bas sont occupés, il apparait que ce triangle a determiné la bonne place du triangle à droite ou qu'il a determiné un mauvais placement

            If trg2 = 1 Then


                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    ' Pass 2 pairs chiffre2g from the piece on the right with chiffre1d.
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g

                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2g
                                calcul.chiffre2.Text = chiffre1d
                            Else
                                calcul.chiffre1.Text = chiffre1d
                                calcul.chiffre2.Text = chiffre2g

                            End If
                            calcul.signe1.Text = "x"

                        Else
                            If operation = 4 Then

                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d

                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g

                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d

                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                                If mul = 1 Then
                                    calcul.chiffre3.Text = chiffre3d
                                    calcul.chiffre4.Text = chiffre1g
                                Else
                                    calcul.chiffre3.Text = chiffre1g
                                    calcul.chiffre4.Text = chiffre3d

                                End If
                                calcul.signe2.Text = "x"


                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h

                                End If
                                calcul.signe3.Text = "x"

                            Else
                                If operation = 4 Then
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
                        End If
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
        ' on refait la même chose à droite  si le triangle23_5 n'a rien trouvé de valable à gauche ni à droite ni s'il a trouvé quelque chose de mauvais à gauche ou à droite
        If trg1 = 0 And trg2 = 0 Then

            ' Calcul à gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Pass 3 runs only when neither side pass snapped. It places
                                ' triangle23_5 above a piece, read on its "h" side and shown
                                ' against chiffre1b.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()
                                ' Here the spot is 53 pixels above the candidate, at the same
                                ' Left. With ctrl.Top = 200, a Top from 137 to 157 is accepted and
                                ' snapped to 147.
                                If (triangle23_5.Top - ctrl.Top + 53 <= 10 And triangle23_5.Top - ctrl.Top + 53 >= -10 And triangle23_5.Left - ctrl.Left <= 10 And triangle23_5.Left - ctrl.Left >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then ' le test des couleurs en première étape après le test des emplacements est un facteur d'élimination des cas. Ensuite il faut déterminer les chiffres. 
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h" ' chiffre à placer dans le triangle23_5

                                        '  position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping uses the exact 53-pixel row step, the same
                                        ' offset the lower-neighbour checks expect.
                                        triangle23_5.Top = ctrl.Top - 53
                                        triangle23_5.Left = ctrl.Left

                                        triangle23_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' vérification des autres triangles(à droites
            If trg3 = 1 Then
                ' couleur du triangle à droite
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (triangle23_5.Left - 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then ' le test des couleurs en première étape après le test des emplacements est un facteur d'élimination des cas. Ensuite il faut déterminer les chiffres. 
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"

                                            'position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' couleur du triangle en haut
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If (triangle23_5.Left + 30 = ctrl3.Left And triangle23_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then ' le test des couleurs en première étape après le test des emplacements est un facteur d'élimination des cas. Ensuite il faut déterminer les chiffres. 
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"

                                            'position avant puis chiffrage et position ensuite (attention pour le test coincidence
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub ' si la couleur est fausse il n'y a pas besoin d'aller chercher la couleur des deux autres opérations pour ce tour de boucle

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' Réinitialisation du triangle23_5 avec un triangle vierge s'il est déjà placé ou indication de la panneau des résultats s'il est bien placé
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then ' le dernier test est un cas bizarre, très rare, 
                                    triangle23_5.Enabled = True 'je change le triangle23_5 dès que le triangle control est positionné sous le triangle control
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    triangle23_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    ' Pass 3 pairs chiffre2h from the piece below with chiffre1b.
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h

                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2h
                                calcul.chiffre2.Text = chiffre1b
                            Else
                                calcul.chiffre1.Text = chiffre1b
                                calcul.chiffre2.Text = chiffre2h

                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2h > chiffre1b Then
                                    calcul.chiffre1.Text = chiffre2h
                                    calcul.chiffre2.Text = chiffre1b

                                Else
                                    calcul.chiffre1.Text = chiffre1b
                                    calcul.chiffre2.Text = chiffre2h

                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d

                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                                If mul = 1 Then
                                    calcul.chiffre3.Text = chiffre3d
                                    calcul.chiffre4.Text = chiffre1g
                                Else
                                    calcul.chiffre3.Text = chiffre1g
                                    calcul.chiffre4.Text = chiffre3d

                                End If
                                calcul.signe2.Text = "x"
                            Else
                                If operation = 4 Then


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

                        End If
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1) ' Génère au hasard 1 ou 2 pour affichage en haut ou à droite
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h

                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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

                        End If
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

        ' updates du compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises at most once per drop, whichever pass snapped. Every Exit Sub
            ' above skips it.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' Repositionnement du triangle23_5 s'il a raté le but à : le triangle revient à sa position initiale
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'if un des deux emplacements est OK, pas d'effacement du triangle23_5
            ' When no pass snapped, the piece goes back to triangle23_2's position.
            triangle23_5.Top = triangle23_2.Top
            triangle23_5.Left = triangle23_2.Left

        End If

    End Sub
End Class
