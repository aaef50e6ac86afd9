Imports System.Data.OleDb
Imports System.Math
Imports Microsoft.VisualBasic.FileIO

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handles the release of triangle16_1. It tries to snap the triangle beside one triangle
    ''' already on the grid, in a fixed order: a neighbour on the left first (trg1), then one on the
    ''' right (trg2) only if no left neighbour was accepted, then one below (trg3) only if neither
    ''' side was accepted. A match freezes the triangle, opens one calculseul window with up to
    ''' three exercises and increments the counter. A wrong colour or an occupied cell sends the
    ''' triangle back to the position of triangle16_2 and leaves with no window and no count.
    ''' </summary>
    Private Sub triangle16_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_1.MouseUpEvent
        ' The right button swaps the visible triangle for triangle16_2. The placement checks below
        ' do not run after a right release.
        If e.button = 2 Then
            triangle16_1.Visible = False
            triangle16_2.Visible = True
            triangle16_2.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each flag marks one neighbour found during this release. The trg flags mark the first
        ' neighbour, which decides the placement. The trd and trh flags mark further touching
        ' neighbours, each of which adds an exercise line. They are cleared first so only this
        ' drop decides which lines are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the dragged triangle's own edge numbers. chiffre1g is paired with the
        ' neighbour on its left, chiffre1d with the one on its right, and chiffre1b with the one
        ' below. Each becomes one operand of an exercise.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 5

        ' Grid triangles are named "triangle<a>_<b>". This scan covers only the even suffixes 2, 4
        ' and 6, so triangle16_1 (suffix 1) is never compared with itself, even after it has been
        ' frozen. Each of the 183 names is looked up by walking every control of Panel1.
        For a = 1 To 61 Step 1 'pour aller en continuité de a variable
            For b = 2 To 6 Step 2 'pour aller en "pas de 2" de b variable (lignes de triangles)
                triangle = "triangle" & a & "_" & b 'choix du triangle
                For Each ctrl In Panel1.Controls 'pour faire un controle d'un traingle
                    If ctrl.Name = triangle Then 'si le nom de triangle=triangle
                        ' Only frozen triangles (Enabled = False) count as placed. Only those
                        ' whose top lies more than one triangle height above the top of socle1 can
                        ' receive a drop, so pieces still on the base are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si le triangle(ctrl) est cliqué et a une position
                            ' Mid from position 9 drops the 8 letters of "triangle" and keeps the
                            ' rest, so "triangle12_4" gives "coul12_4d". The last letter picks
                            ' which edge of the neighbour is read: d here, g and h elsewhere.
                            ' couleur_triangle is called with this address, and couleur is tested
                            ' after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'recupadresse couleur
                            couleur_triangle() 'procedure couleur_triangle
                            ' Snap zone for a left neighbour: triangle16_1 must be within 10 px of
                            ' the same Top and of Left + 30. With a neighbour at Left 100 and Top
                            ' 200, a drop at Left 120 to 140 and Top 190 to 210 is accepted and
                            ' then set to exactly 130, 200.
                            If triangle16_1.Top - ctrl.Top <= 10 And triangle16_1.Top - ctrl.Top >= -10 _
                            And triangle16_1.Left - (ctrl.Left + 30) <= 10 And triangle16_1.Left - (ctrl.Left + 30) >= -10 Then
                                'si le triangle est en plein milieu voulu
                                If couleur = 2 Or couleur = 4 Then
                                    ' Reached only when the neighbour's edge colour is 2 or 4. The
                                    ' same rule holds for the whole handler: d edges accept 2 or
                                    ' 4, g edges 3 or 4, h edges 1 or 4.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'recup l'adresse des chiffres
                                    chiffrage() 'procedure chiffrage
                                    ' chiffrage is called with the same address, and chiffred is
                                    ' read after it for a d address. The g and h cases read
                                    ' chiffreg and chiffreh.
                                    chiffre2d = chiffred 'attribution chiffre a la variable
                                    ' The snap must be exact, because the later neighbour checks
                                    ' compare positions with = and not with the 10 px tolerance.
                                    triangle16_1.Top = ctrl.Top 'le triangle metalique doit s'aligner au mouvement de la souris
                                    triangle16_1.Left = ctrl.Left + 30
                                    ' Freezing marks the triangle as placed, since every scan
                                    ' treats Enabled = False as placed.
                                    triangle16_1.Enabled = False 'quand le triangle est mis sur la grille il nest plus deplacable
                                    trg1 = 1 'trg1 prend la valeurde 1 variable verification
                                Else
                                    ' A wrong colour ends the handler at the first mismatching
                                    ' neighbour. The triangle returns to triangle16_2's position,
                                    ' no window opens and the counter is not incremented.
                                    triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                    triangle16_1.Left = triangle16_2.Left
                                    Exit Sub 'sortie du module
                                End If
                            Else

                            End If


                        Else

                        End If
                    Else

                    End If

                Next

            Next


        Next

        ' Looks for a second neighbour on the right, at exactly Left + 30 on the same row. Its g
        ' edge meets chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1 'pour aller en continuité de c variable
                For d = 2 To 6 Step 2 'pour aller en "pas de 2" de d variable (lignes de triangles)
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls 'pour faire un controle d'un traingle
                        If ctrl2.Name = triangle2 Then 'si le nom de triangle=triangle
                            If ctrl2.Enabled = False Then 'si le triangle (ctrl) est cliqué et a une position
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'recupadresse couleur
                                couleur_triangle() 'procedure couleur_triangle
                                ' Exact equality works here because triangle16_1 was snapped
                                ' above.
                                If triangle16_1.Left + 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then
                                    'si le triangle est en plein milieu voulu
                                    If couleur = 3 Or couleur = 4 Then 'si la couleur du triangle est 3 ou 4
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'recup l'adresse des chiffres
                                        chiffrage() 'procedure chiffrage
                                        chiffre3g = chiffreg 'attribution chiffre a la variable
                                        trd1 = 1 'trd1 prend la valeurde 1 variable verification
                                    Else
                                        ' A wrong colour on a further neighbour cancels the first
                                        ' match too. The triangle is unfrozen and sent back, so a
                                        ' drop is kept only if every checked neighbour matches.
                                        triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True
                                        Exit Sub  'sortie du module
                                    End If
                                Else

                                End If


                            Else

                            End If
                        Else

                        End If

                    Next

                Next


            Next
        End If

        ' Looks for a neighbour below, 53 px lower at the same Left. Its h edge meets chiffre1b.
        If trg1 = 1 Then 'si trg1=1 (lors de la pose du triangle 1)
            For f = 1 To 61 Step 1 'pour aller en continuité de f variable
                For g = 2 To 6 Step 2 'pour aller en "pas de (+)2" de g variable (lignes de triangles)
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls 'pour faire un controle d'un traingle
                        If ctrl3.Name = triangle3 Then 'si le nom de triangle=triangle
                            If ctrl3.Enabled = False Then 'si le triangle (ctrl) est cliqué et a une position
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'recupadresse couleur
                                couleur_triangle() 'procedure couleur_triangle
                                ' For example, triangle16_1 at Top 200 looks for a frozen triangle
                                ' at Top 253.
                                If triangle16_1.Top + 53 = ctrl3.Top And triangle16_1.Left = ctrl3.Left Then
                                    'si le triangle est en plein milieu voulu
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'recup l'adresse des chiffres
                                        chiffrage() 'procedure chiffrage
                                        chiffre4h = chiffreh 'attribution chiffre a la variable
                                        trh1 = 1 'trh1 prend la valeurde 1 variable verification
                                    Else
                                        triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True
                                        Exit Sub 'sortie du module
                                    End If
                                Else

                                End If


                            Else

                            End If
                        Else

                        End If

                    Next

                Next


            Next
        End If

        'ici aucun triangle n'est poser l'objetif c'est de donner la possibilité de revenir au triangle de départ
        For h = 1 To 61 Step 1 'pour aller en continuité de h variable
            ' Occupied-cell check. The odd suffixes 1, 3 and 5 form the set triangle16_1 belongs
            ' to, hence the explicit name exclusion. If another frozen triangle already sits
            ' exactly where triangle16_1 now is, the drop is undone. This runs after the neighbour
            ' checks and before any window opens.
            For i = 1 To 5 Step 2 'pour aller en "pas de (+)2" de i variable (lignes de triangles)
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls 'pour faire un controle d'un traingle
                    If ctrl4.Name = triangle4 Then 'si le nom de triangle=triangle
                        If ctrl4.Enabled = False Then 'et les trois triangles doivent etre alignés
                            If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle16_1") Then 'c'est le triangle actuellment dans le champ graphique
                                triangle16_1.Enabled = True
                                triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                triangle16_1.Left = triangle16_2.Left
                                triangle16_1.Enabled = True
                                Exit Sub 'sortie du module
                            Else

                            End If
                        Else

                        End If
                    Else

                    End If

                Next

            Next


        Next

        ' One calculseul window opens per accepted drop. Its first line always pairs the first
        ' neighbour's number with the matching edge of this triangle. The form is shown before its
        ' labels are filled.
        If trg1 = 1 Then
            Dim jeu As calculseul = New calculseul
            jeu.Show()

            ' operation chooses the same kind of exercise for every line: 1 addition, 2
            ' subtraction, 3 multiplication, 4 division.
            If operation = 1 Then
                jeu.chiffre1.Text = chiffre2d
                jeu.chiffre2.Text = chiffre1g
                jeu.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction


                ' The larger number goes first so the difference is never negative; 3 and 8 gives
                ' 8 - 3. On equal values the order makes no difference.
                If chiffre2d > chiffre1g Then
                    jeu.chiffre1.Text = chiffre2d
                    jeu.chiffre2.Text = chiffre1g
                Else
                    jeu.chiffre1.Text = chiffre1g
                    jeu.chiffre2.Text = chiffre2d
                End If
                jeu.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2, each about half the time. It only decides which factor is shown
                ' first.
                Randomize() 'mul entre 1 et 2
                mul = CInt(Int((2 * Rnd()) + 1))


                If mul = 1 Then
                    jeu.chiffre1.Text = chiffre2d
                    jeu.chiffre2.Text = chiffre1g
                Else
                    jeu.chiffre1.Text = chiffre1g
                    jeu.chiffre2.Text = chiffre2d
                End If

                jeu.signe1.Text = "x"
            ElseIf operation = 4 Then 'division


                ' The larger number goes first so the quotient is at least 1; 2 and 8 gives 8 : 2.
                If chiffre2d > chiffre1g Then
                    jeu.chiffre1.Text = chiffre2d
                    jeu.chiffre2.Text = chiffre1g
                Else
                    jeu.chiffre1.Text = chiffre1g
                    jeu.chiffre2.Text = chiffre2d
                End If
                jeu.signe1.Text = ":"
            End If 'choix de l'operation

            ' The second line is filled only when the right neighbour was also found.
            If trd1 = 1 Then

                If operation = 1 Then
                    jeu.chiffre3.Text = chiffre3g
                    jeu.chiffre4.Text = chiffre1d
                    jeu.signe2.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        jeu.chiffre3.Text = chiffre3g
                        jeu.chiffre4.Text = chiffre1d
                    Else
                        jeu.chiffre3.Text = chiffre1d
                        jeu.chiffre4.Text = chiffre3g
                    End If


                    jeu.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() 'mul entre 1 et 2

                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        jeu.chiffre3.Text = chiffre3g
                        jeu.chiffre4.Text = chiffre1d
                    Else
                        jeu.chiffre3.Text = chiffre1d
                        jeu.chiffre4.Text = chiffre3g
                    End If
                    jeu.signe2.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then
                        jeu.chiffre3.Text = chiffre3g
                        jeu.chiffre4.Text = chiffre1d
                    Else
                        jeu.chiffre3.Text = chiffre1d
                        jeu.chiffre4.Text = chiffre3g
                    End If

                    jeu.signe2.Text = ":"
                End If
            End If
            ' The third line is filled only when the neighbour below was also found.
            If trh1 = 1 Then

                If operation = 1 Then
                    jeu.chiffre5.Text = chiffre4h
                    jeu.chiffre6.Text = chiffre1b
                    jeu.signe3.Text = "+"
                ElseIf operation = 2 Then 'soustraction


                    If chiffre4h > chiffre1b Then
                        jeu.chiffre5.Text = chiffre4h
                        jeu.chiffre6.Text = chiffre1b
                    Else
                        jeu.chiffre5.Text = chiffre1b
                        jeu.chiffre6.Text = chiffre4h
                    End If
                    jeu.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize() 'mul entre 1 et 2
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        jeu.chiffre5.Text = chiffre4h
                        jeu.chiffre6.Text = chiffre1b
                    Else
                        jeu.chiffre5.Text = chiffre1b
                        jeu.chiffre6.Text = chiffre4h
                    End If
                    jeu.signe3.Text = "x"
                ElseIf operation = 4 Then 'division


                    If chiffre4h > chiffre1b Then
                        jeu.chiffre5.Text = chiffre4h
                        jeu.chiffre6.Text = chiffre1b
                    Else
                        jeu.chiffre5.Text = chiffre1b
                        jeu.chiffre6.Text = chiffre4h
                    End If
                    jeu.signe3.Text = ":"
                End If 'choix de l'operation

            End If 'dernier if trh1
            ' A line with no neighbour shows "/" in every field and has its answer box disabled.
            If trd1 = 0 Then 'si le triangle 3 nest pas poser
                jeu.chiffre3.Text = "/"
                jeu.chiffre4.Text = "/"
                jeu.resultat2.Text = "/"
                jeu.resultat2.Enabled = False
            End If
            If trh1 = 0 Then 'si le triangle 3 nest pas poser
                jeu.chiffre5.Text = "/"
                jeu.chiffre6.Text = "/"
                jeu.resultat3.Text = "/"
                jeu.resultat3.Enabled = False
            End If
            ' When only the first line is filled, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then 'si le triangle 3 nest pas poser
                jeu.total.Text = "/"
                jeu.total.Enabled = False
            End If ' resultat 1ere serie de labels

            ' When chiffremultiple is 1, nombrechiffre & " x" is put before every operand label of
            ' the filled lines only.
            If chiffremultiple = 1 Then

                jeu.m1.Text = nombrechiffre & " x"
                jeu.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    jeu.m3.Text = nombrechiffre & " x"
                    jeu.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    jeu.m5.Text = nombrechiffre & " x"
                    jeu.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If ' calcul seul 

        ' This is tried only when no left neighbour was accepted. It is the mirror case, with the
        ' first neighbour on the right.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1 'pour aller en continuité de a variable
                For b = 2 To 6 Step 2 'pour aller en "pas de 2" de b variable (lignes de triangles)
                    triangle = "triangle" & a & "_" & b 'choix du triangle
                    For Each ctrl In Panel1.Controls 'pour faire un controle d'un traingle
                        If ctrl.Name = triangle Then 'si le nom de triangle=triangle
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si le triangle(ctrl) est cliqué et a une position
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'recupadresse couleur
                                couleur_triangle() 'procedure couleur_triangle
                                ' Snap zone for a right neighbour: within 10 px of the same Top
                                ' and of Left - 30. A neighbour at Left 100 and Top 200 accepts
                                ' drops at Left 60 to 80 and snaps to 70, 200.
                                If triangle16_1.Top - ctrl.Top <= 10 And triangle16_1.Top - ctrl.Top >= -10 _
                                And triangle16_1.Left - (ctrl.Left - 30) <= 10 And triangle16_1.Left - (ctrl.Left - 30) >= -10 Then
                                    'si le triangle est en plein milieu voulu
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'recup l'adresse des chiffres
                                        chiffrage() 'procedure chiffrage
                                        ' The right neighbour's g edge meets chiffre1d.
                                        chiffre2g = chiffreg 'attribution chiffre a la variable
                                        triangle16_1.Top = ctrl.Top 'le triangle metalique doit s'aligner au mouvement de la souris
                                        triangle16_1.Left = ctrl.Left - 30
                                        triangle16_1.Enabled = False 'quand le triangle est mis sur la grille il nest plus deplacable
                                        trg2 = 1 'trg2 prend la valeurde 1 variable verification
                                        ' gauche is set only on this path in this handler.
                                        gauche = 1
                                    Else
                                        triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                        triangle16_1.Left = triangle16_2.Left
                                        Exit Sub 'sortie du module
                                    End If
                                Else

                                End If


                            Else

                            End If
                        Else

                        End If

                    Next

                Next


            Next

            ' Looks for a second neighbour on the left, at exactly Left - 30. Its d edge meets
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1 'pour aller en continuité de c variable
                    For d = 2 To 6 Step 2 'pour aller en "pas de 2" de d variable (lignes de triangles)
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls 'pour faire un controle d'un traingle
                            If ctrl2.Name = triangle2 Then 'si le nom de triangle=triangle
                                If ctrl2.Enabled = False Then 'si le triangle (ctrl) est cliqué et a une position
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'recupadresse couleur
                                    couleur_triangle() 'procedure couleur_triangle
                                    If triangle16_1.Left - 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then
                                        'si le triangle est en plein milieu voulu
                                        If couleur = 2 Or couleur = 4 Then 'si la couleur du triangle est 2 ou 4
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'recup l'adresse des chiffres
                                            chiffrage() 'procedure chiffrage
                                            chiffre3d = chiffred 'attribution chiffre a la variable
                                            trd2 = 1 'trd2 prend la valeurde 1 variable verification
                                        Else
                                            triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub  'sortie du module
                                        End If
                                    Else

                                    End If


                                Else

                                End If
                            Else

                            End If

                        Next

                    Next


                Next
            End If

            ' Looks for the neighbour below, exactly as in the left-neighbour case.
            If trg2 = 1 Then 'si trg2=1 (lors de la pose du triangle 1)
                For f = 1 To 61 Step 1 'pour aller en continuité de f variable
                    For g = 2 To 6 Step 2 'pour aller en "pas de (+)2" de g variable (lignes de triangles)
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls 'pour faire un controle d'un traingle
                            If ctrl3.Name = triangle3 Then 'si le nom de triangle=triangle
                                If ctrl3.Enabled = False Then 'si le triangle (ctrl) est cliqué et a une position
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'recupadresse couleur
                                    couleur_triangle() 'procedure couleur_triangle
                                    If triangle16_1.Top + 53 = ctrl3.Top And triangle16_1.Left = ctrl3.Left Then
                                        'si le triangle est en plein milieu voulu
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'recup l'adresse des chiffres
                                            chiffrage() 'procedure chiffrage
                                            chiffre4h = chiffreh 'attribution chiffre a la variable
                                            trh2 = 1 'trh2 prend la valeurde 1 variable verification
                                        Else
                                            triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub 'sortie du module
                                        End If
                                    Else

                                    End If


                                Else

                                End If
                            Else

                            End If

                        Next

                    Next


                Next
            End If

            'ici aucun triangle n'est poser l'objetif c'est de donner la possibilité de revenir au triangle de départ
            For h = 1 To 61 Step 1 'pour aller en continuité de h variable
                ' Same occupied-cell check, with the same exclusion of triangle16_1 itself.
                For i = 1 To 5 Step 2 'pour aller en "pas de (+)2" de i variable (lignes de triangles)
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls 'pour faire un controle d'un traingle
                        If ctrl4.Name = triangle4 Then 'si le nom de triangle=triangle
                            If ctrl4.Enabled = False Then 'et les trois triangles doivent etre alignés
                                If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle16_1") Then 'c'est le triangle actuellment dans le champ graphique
                                    triangle16_1.Enabled = True
                                    triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                    triangle16_1.Left = triangle16_2.Left
                                    triangle16_1.Enabled = True
                                    Exit Sub 'sortie du module
                                Else

                                End If
                            Else

                            End If
                        Else

                        End If

                    Next

                Next


            Next

            ' Same window layout as before. The first line pairs chiffre2g with chiffre1d.
            If trg2 = 1 Then
                Dim jeu As calculseul = New calculseul
                jeu.Show()

                If operation = 1 Then
                    jeu.chiffre1.Text = chiffre2g
                    jeu.chiffre2.Text = chiffre1d
                    jeu.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction


                    If chiffre2g > chiffre1d Then
                        jeu.chiffre1.Text = chiffre2g
                        jeu.chiffre2.Text = chiffre1d
                    Else
                        jeu.chiffre1.Text = chiffre1d
                        jeu.chiffre2.Text = chiffre2g
                    End If
                    jeu.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize() 'mul entre 1 et 2
                    mul = CInt(Int((2 * Rnd()) + 1))


                    If mul = 1 Then
                        jeu.chiffre1.Text = chiffre2g
                        jeu.chiffre2.Text = chiffre1d
                    Else
                        jeu.chiffre1.Text = chiffre1d
                        jeu.chiffre2.Text = chiffre2g
                    End If

                    jeu.signe1.Text = "x"
                ElseIf operation = 4 Then 'division


                    If chiffre2g > chiffre1d Then
                        jeu.chiffre1.Text = chiffre2g
                        jeu.chiffre2.Text = chiffre1d
                    Else
                        jeu.chiffre1.Text = chiffre1d
                        jeu.chiffre2.Text = chiffre2g
                    End If
                    jeu.signe1.Text = ":"
                End If 'choix de l'operation

                ' The second line pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        jeu.chiffre3.Text = chiffre3d
                        jeu.chiffre4.Text = chiffre1g
                        jeu.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            jeu.chiffre3.Text = chiffre3d
                            jeu.chiffre4.Text = chiffre1g
                        Else
                            jeu.chiffre3.Text = chiffre1g
                            jeu.chiffre4.Text = chiffre3d
                        End If


                        jeu.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() 'mul entre 1 et 2

                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            jeu.chiffre3.Text = chiffre3d
                            jeu.chiffre4.Text = chiffre1g
                        Else
                            jeu.chiffre3.Text = chiffre1g
                            jeu.chiffre4.Text = chiffre3d
                        End If
                        jeu.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            jeu.chiffre3.Text = chiffre3d
                            jeu.chiffre4.Text = chiffre1g
                        Else
                            jeu.chiffre3.Text = chiffre1g
                            jeu.chiffre4.Text = chiffre3d
                        End If

                        jeu.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        jeu.chiffre5.Text = chiffre4h
                        jeu.chiffre6.Text = chiffre1b
                        jeu.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction


                        If chiffre4h > chiffre1b Then
                            jeu.chiffre5.Text = chiffre4h
                            jeu.chiffre6.Text = chiffre1b
                        Else
                            jeu.chiffre5.Text = chiffre1b
                            jeu.chiffre6.Text = chiffre4h
                        End If
                        jeu.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize() 'mul entre 1 et 2
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            jeu.chiffre5.Text = chiffre4h
                            jeu.chiffre6.Text = chiffre1b
                        Else
                            jeu.chiffre5.Text = chiffre1b
                            jeu.chiffre6.Text = chiffre4h
                        End If
                        jeu.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division


                        If chiffre4h > chiffre1b Then
                            jeu.chiffre5.Text = chiffre4h
                            jeu.chiffre6.Text = chiffre1b
                        Else
                            jeu.chiffre5.Text = chiffre1b
                            jeu.chiffre6.Text = chiffre4h
                        End If
                        jeu.signe3.Text = ":"
                    End If 'choix de l'operation

                End If
                If trd2 = 0 Then 'si le triangle 3 nest pas poser
                    jeu.chiffre3.Text = "/"
                    jeu.chiffre4.Text = "/"
                    jeu.resultat2.Text = "/"
                    jeu.resultat2.Enabled = False
                End If
                If trh2 = 0 Then 'si le triangle 3 nest pas poser
                    jeu.chiffre5.Text = "/"
                    jeu.chiffre6.Text = "/"
                    jeu.resultat3.Text = "/"
                    jeu.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then 'si le triangle 3 nest pas poser
                    jeu.total.Text = "/"
                    jeu.total.Enabled = False
                End If ' resultat 1ere serie de labels

                If chiffremultiple = 1 Then

                    jeu.m1.Text = nombrechiffre & " x"
                    jeu.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        jeu.m3.Text = nombrechiffre & " x"
                        jeu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        jeu.m5.Text = nombrechiffre & " x"
                        jeu.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If ' calcul seul 
        End If

        ' ****************************************************************************************

        'ici aucun triangle n'est poser l'objetif est de verifier si aucun triangle est posé dans la grille
        'si ils n'y a aucun triangle poser alors lorsque l'eleve choisit de lacher le triangle alors le triangle 3(ici appeler 4)
        ' totalement horizontal revient a sa case de départ 

        If trg1 = 0 And trg2 = 0 Then 'y a t-il un triangle en mode gauche alors chercher la couleurID="h" du triangle
            ' This is tried only when neither side neighbour was accepted, so the first neighbour
            ' is the one below.
            For a = 1 To 61 Step 1 'pour aller en continuité de a variable
                For b = 2 To 6 Step 2 'pour aller en "pas de 2" de b variable (lignes de triangles)
                    triangle = "triangle" & a & "_" & b 'choix du triangle
                    For Each ctrl In Panel1.Controls 'pour faire un controle d'un traingle
                        If ctrl.Name = triangle Then 'si le nom de triangle=triangle
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si le triangle(ctrl) est cliqué et a une position
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'recupadresse couleur
                                couleur_triangle() 'procedure couleur_triangle

                                'reconnaisance du triangle doit etre aligné par le haut avec le triangle3 et par la droite

                                If triangle16_1.Top - ctrl.Top + 53 <= 10 And triangle16_1.Top - ctrl.Top + 53 >= -10 _
                                And triangle16_1.Left - ctrl.Left <= 10 And triangle16_1.Left - ctrl.Left >= -10 Then
                                    'si le triangle est en plein milieu voulu
                                    If couleur = 1 Or couleur = 4 Then 'si la couleur du triangle trouve est 1 ou 4
                                        ' Snap zone: within 10 px of Top - 53 and of the same
                                        ' Left. A neighbour at Left 100 and Top 253 accepts drops
                                        ' at Top 190 to 210 and Left 90 to 110, then snaps to 100,
                                        ' 200.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'recup l'adresse des chiffres
                                        chiffrage() 'procedure chiffrage
                                        chiffre2h = chiffreh 'attribution chiffre a la variable
                                        ' The 53 px row offset is the same one the other cases
                                        ' check with exact equality.
                                        triangle16_1.Top = ctrl.Top - 53 'le triangle metalique doit s'aligner au mouvement de la souris
                                        triangle16_1.Left = ctrl.Left
                                        triangle16_1.Enabled = False 'quand le triangle est mis sur la grille il nest plus deplacable
                                        trg3 = 1 'trg3 prend la valeurde 1 variable verification
                                    Else
                                        triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                        triangle16_1.Left = triangle16_2.Left
                                        Exit Sub 'sortie du module
                                    End If
                                Else

                                End If


                            Else

                            End If
                        Else

                        End If

                    Next

                Next


            Next
            ' vu que le triangle choisit a une ID="h"   alors verifier que le triangle 2 est placé et répond aussi a cette condition
            'le plus haut a gauche on verifie qu'il est présent ainsi que celui a droite qui doit aussi répondre 
            'a la condition ID donc que la coulerID=1 ou 4

            If trg3 = 1 Then
                ' Looks for a left neighbour at exactly Left - 30. Its d edge is stored as
                ' chiffre3d and sets trd3.
                For c = 1 To 61 Step 1 'pour aller en continuité de c variable
                    For d = 2 To 6 Step 2 'pour aller en "pas de 2" de d variable (lignes de triangles)
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls 'pour faire un controle d'un traingle
                            If ctrl2.Name = triangle2 Then 'si le nom de triangle=triangle
                                If ctrl2.Enabled = False Then 'si le triangle (ctrl) est cliqué et a une position
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'recupadresse couleur
                                    couleur_triangle() 'procedure couleur_triangle
                                    If triangle16_1.Left - 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top Then
                                        'si le triangle est en plein milieu voulu
                                        If couleur = 2 Or couleur = 4 Then 'si la couleur du triangle est 2 ou 4
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'recup l'adresse des chiffres
                                            chiffrage() 'procedure chiffrage
                                            chiffre3d = chiffred 'attribution chiffre a la variable
                                            trd3 = 1 'trd3 prend la valeurde 1 variable verification
                                        Else
                                            triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub  'sortie du module
                                        End If
                                    Else

                                    End If


                                Else

                                End If
                            Else

                            End If

                        Next

                    Next


                Next
            End If
            '*******************************************************************************************************



            If trg3 = 1 Then 'si trg3=1 (lors de la pose du triangle 1)
                ' Looks for a right neighbour at exactly Left + 30. A match sets the same trd3
                ' flag as the left neighbour, and its number goes to chiffre3g.
                For f = 1 To 61 Step 1 'pour aller en continuité de f variable
                    For g = 2 To 6 Step 2 'pour aller en "pas de (+)2" de g variable (lignes de triangles)
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls 'pour faire un controle d'un traingle
                            If ctrl3.Name = triangle3 Then 'si le nom de triangle=triangle
                                If ctrl3.Enabled = False Then 'si le triangle (ctrl) est cliqué et a une position
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'recupadresse couleur
                                    couleur_triangle() 'procedure couleur_triangle
                                    If triangle16_1.Left + 30 = ctrl3.Left And triangle16_1.Top = ctrl3.Top Then
                                        'si le triangle est en plein milieu voulu
                                        If couleur = 3 Or couleur = 4 Then 'si la couleur du triangle est 3 ou 4
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'recup l'adresse des chiffres
                                            chiffrage() 'procedure chiffrage
                                            chiffre3g = chiffreg 'attribution chiffre a la variable
                                            trd3 = 1 'trd3 prend la valeurde 1 variable verification
                                        Else
                                            triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub 'sortie du module
                                        End If
                                    Else

                                    End If


                                Else

                                End If
                            Else

                            End If

                        Next

                    Next


                Next
            End If

            'ici aucun triangle n'est poser l'objetif c'est de donner la possibilité de revenir au triangle de départ
            For h = 1 To 61 Step 1 'pour aller en continuité de h variable
                For i = 1 To 5 Step 2 'pour aller en "pas de (+)2" de i variable (lignes de triangles)
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls 'pour faire un controle d'un traingle
                        If ctrl4.Name = triangle4 Then 'si le nom de triangle=triangle
                            If ctrl4.Enabled = False Then 'et les trois triangles doivent etre alignés
                                If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle16_1") Then 'c'est le triangle actuellment dans le champ graphique
                                    triangle16_1.Enabled = True
                                    triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
                                    triangle16_1.Left = triangle16_2.Left
                                    triangle16_1.Enabled = True
                                    Exit Sub 'sortie du module
                                Else

                                End If
                            Else

                            End If
                        Else

                        End If

                    Next

                Next


            Next

            ' The first line pairs chiffre2h, from the neighbour below, with chiffre1b.
            If trg3 = 1 Then
                Dim jeu As calculseul = New calculseul
                jeu.Show()

                If operation = 1 Then
                    jeu.chiffre1.Text = chiffre2h
                    jeu.chiffre2.Text = chiffre1b
                    jeu.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction


                    If chiffre2h > chiffre1b Then
                        jeu.chiffre1.Text = chiffre2h
                        jeu.chiffre2.Text = chiffre1b
                    Else
                        jeu.chiffre1.Text = chiffre1b
                        jeu.chiffre2.Text = chiffre2h
                    End If
                    jeu.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize() 'mul entre 1 et 2
                    mul = CInt(Int((2 * Rnd()) + 1))


                    If mul = 1 Then
                        jeu.chiffre1.Text = chiffre2h
                        jeu.chiffre2.Text = chiffre1b
                    Else
                        jeu.chiffre1.Text = chiffre1b
                        jeu.chiffre2.Text = chiffre2h
                    End If

                    jeu.signe1.Text = "x"
                ElseIf operation = 4 Then 'division


                    If chiffre2h > chiffre1b Then
                        jeu.chiffre1.Text = chiffre2h
                        jeu.chiffre2.Text = chiffre1b
                    Else
                        jeu.chiffre1.Text = chiffre1b
                        jeu.chiffre2.Text = chiffre2h
                    End If
                    jeu.signe1.Text = ":"
                End If 'choix de l'operation

                ' The second line uses chiffre3d with chiffre1g, whichever side neighbour set
                ' trd3.
                If trd3 = 1 Then

                    If operation = 1 Then
                        jeu.chiffre3.Text = chiffre3d
                        jeu.chiffre4.Text = chiffre1g
                        jeu.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            jeu.chiffre3.Text = chiffre3d
                            jeu.chiffre4.Text = chiffre1g
                        Else
                            jeu.chiffre3.Text = chiffre1g
                            jeu.chiffre4.Text = chiffre3d
                        End If


                        jeu.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() 'mul entre 1 et 2

                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            jeu.chiffre3.Text = chiffre3d
                            jeu.chiffre4.Text = chiffre1g
                        Else
                            jeu.chiffre3.Text = chiffre1g
                            jeu.chiffre4.Text = chiffre3d
                        End If
                        jeu.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            jeu.chiffre3.Text = chiffre3d
                            jeu.chiffre4.Text = chiffre1g
                        Else
                            jeu.chiffre3.Text = chiffre1g
                            jeu.chiffre4.Text = chiffre3d
                        End If

                        jeu.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        jeu.chiffre5.Text = chiffre4h
                        jeu.chiffre6.Text = chiffre1b
                        jeu.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction


                        If chiffre4h > chiffre1b Then
                            jeu.chiffre5.Text = chiffre4h
                            jeu.chiffre6.Text = chiffre1b
                        Else
                            jeu.chiffre5.Text = chiffre1b
                            jeu.chiffre6.Text = chiffre4h
                        End If
                        jeu.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize() 'mul entre 1 et 2
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            jeu.chiffre5.Text = chiffre4h
                            jeu.chiffre6.Text = chiffre1b
                        Else
                            jeu.chiffre5.Text = chiffre1b
                            jeu.chiffre6.Text = chiffre4h
                        End If
                        jeu.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division


                        If chiffre4h > chiffre1b Then
                            jeu.chiffre5.Text = chiffre4h
                            jeu.chiffre6.Text = chiffre1b
                        Else
                            jeu.chiffre5.Text = chiffre1b
                            jeu.chiffre6.Text = chiffre4h
                        End If
                        jeu.signe3.Text = ":"
                    End If 'choix de l'operation

                End If
                If trd3 = 0 Then 'si le triangle 3 nest pas poser
                    jeu.chiffre3.Text = "/"
                    jeu.chiffre4.Text = "/"
                    jeu.resultat2.Text = "/"
                    jeu.resultat2.Enabled = False
                End If
                If trh3 = 0 Then 'si le triangle 3 nest pas poser
                    jeu.chiffre5.Text = "/"
                    jeu.chiffre6.Text = "/"
                    jeu.resultat3.Text = "/"
                    jeu.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then 'si le triangle 3 nest pas poser
                    jeu.total.Text = "/"
                    jeu.total.Enabled = False
                End If ' resultat 1ere serie de labels

                If chiffremultiple = 1 Then
                    jeu.m1.Text = nombrechiffre & " x"
                    jeu.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        jeu.m3.Text = nombrechiffre & " x"
                        jeu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        jeu.m5.Text = nombrechiffre & " x"
                        jeu.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If ' calcul seul 
        End If

        ' Counted once per accepted drop. Every rejection has already left through Exit Sub before
        ' this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1 'incrementation du compteur si un triangle est posé
            compteur.Text = compteurtriangle
        End If

        ' No neighbour matched at all. The triangle returns to the start unfrozen, and nothing is
        ' counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'aucun triangle n'est posé
            triangle16_1.Top = triangle16_2.Top 'le triangle reve sa position de depart
            triangle16_1.Left = triangle16_2.Left
        End If

    End Sub 'fin mouse up


End Class
