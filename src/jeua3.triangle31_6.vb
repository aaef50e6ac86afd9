Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle31_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_6.MouseUpEvent
        Dim c1, c2, c3 As calculseul

        'bouton droit
        If e.button = 2 Then
            ' A right click swaps this tile for triangle31_1. The handler leaves here, so the
            ' placement checks below do not run after a right release.
            triangle31_6.Visible = False
            triangle31_1.Visible = True
            triangle31_1.BringToFront()
            Exit Sub


        End If

        'bouton gauche
        If e.button = 1 Then _mouseDown = False

        ' These flags are not declared in this handler, so values from the previous drop survive
        ' until reset. They must be cleared before any scan, or an earlier drop's results would
        ' fill this drop's window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed operands for this tile's own left, right and top edges. Each exercise
        ' pairs one of them with the digit read from the touching neighbour edge.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 2

        'on teste les triangles de gauche
        '**************************************************************************************************************************************************
        'on teste les triangles de droite du 3ème carré
        For a = 1 To 61 Step +1
            For b = 1 To 5 Step +2
                ' Names are built as "triangle" & row & "_" & column, and only the odd columns 1,
                ' 3 and 5 are scanned here. Mid(name, 9, 12) later strips the 8-letter "triangle"
                ' prefix. For example, "triangle12_3" gives "coul12_3d" for the colour and digit
                ' lookups.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Each built name is compared against every control in Panel1. Tiles that are not
                ' inside Panel1 never take part in any check.
                For Each ctrl In Panel1.Controls
                    ' Only the first scan of each placement also requires the tile to be at least
                    ' one tile height above socle1. A lower drop never snaps and ends in the
                    ' return to the home position at the end.
                    If ctrl.Name = triangle Then
                        'on ne fait le test que si le triangle etudie est libre
                        If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                            'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                            couleur_triangle()
                            ' A loose drop is accepted within 10 px either way. For example, with
                            ' the neighbour at Left 100 and Top 200, any Left from 120 to 140 and
                            ' any Top from 190 to 210 is accepted. The tile then snaps to exactly
                            ' (130, 200), 30 px to the right of the neighbour.
                            If triangle31_6.Top - ctrl.Top <= 10 And triangle31_6.Top - ctrl.Top >= -10 And triangle31_6.Left - (ctrl.Left + 30) <= 10 And triangle31_6.Left - (ctrl.Left + 30) >= -10 Then
                                'on test la couleur du triangle pour verifier si les couleurs coincident
                                If couleur = 2 Or couleur = 4 Then
                                    'on cherche le chiffre du triangle pour le donner une valeur
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                    chiffrage()

                                    ' The neighbour's right-edge digit is stored here. It is
                                    ' paired with chiffre1g, this tile's left operand, in the
                                    ' first exercise row.
                                    chiffre2d = chiffred
                                    'on rend les memes coordonées au triangle de reference que ce lui qu'on veut tester
                                    triangle31_6.Top = ctrl.Top
                                    triangle31_6.Left = ctrl.Left + 30
                                    ' The scans only consider disabled tiles. Disabling this one
                                    ' makes it count as placed for the checks that follow and for
                                    ' later drops.
                                    triangle31_6.Enabled = False
                                    'on passe trg1 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                    trg1 = 1
                                Else
                                    'on replace le triangle de reference comme le bouton droit de la souris
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left


                                    ' A colour mismatch ends the handler before the window and the
                                    ' counter are reached. The flags stay as they are until the
                                    ' next drop resets them.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '*************************************************************************************************************************************************

        'on teste les triangles du haut du 3ème carré

        If trg1 = 1 Then
            For c = 1 To 61 Step +1
                For d = 1 To 5 Step +2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            'on ne fait le test que si le triangle etudie est libre
                            If ctrl2.Enabled = False Then
                                'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                                couleur_triangle()

                                ' Exact equality is enough here because the tile was already
                                ' snapped to the grid above. The neighbour must lie 30 px to the
                                ' right, and its left edge ("g") must have colour 1 or 4.
                                If triangle31_6.Left + 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then
                                    'on test la couleur du triangle pour verifier si les couleurs coincident
                                    If couleur = 1 Or couleur = 4 Then
                                        'on cherche le chiffre du triangle pour le donner une valeur
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        'on passe trd1 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                        trd1 = 1

                                    Else
                                        'on replace le triangle de reference comme le bouton droit de la souris
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        ' The tile was already snapped and disabled at this point.
                                        ' Re-enabling it keeps it from counting as placed once it
                                        ' is back at triangle31_1's position.
                                        triangle31_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '****************************************************************************************************************************************

        'on teste les triangles du bas du 3ème carré

        If trg1 = 1 Then
            For f = 1 To 61 Step +1
                For g = 1 To 5 Step +2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            'on ne fait le test que si le triangle etudie est libre
                            If ctrl3.Enabled = False Then
                                'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                                couleur_triangle()


                                ' The neighbour must lie exactly 53 px above at the same Left. Its
                                ' bottom edge ("b") must have colour 3 or 4.
                                If triangle31_6.Top - 53 = ctrl3.Top And triangle31_6.Left = ctrl3.Left Then

                                    'on test la couleur du triangle pour verifier si les couleurs coincident

                                    If couleur = 3 Or couleur = 4 Then
                                        'on cherche le chiffre du triangle pour le donner une valeur
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                        chiffrage()

                                        chiffre4b = chiffreb
                                        'on passe trh1 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                        trh1 = 1
                                    Else
                                        'on replace le triangle de reference comme le bouton droit de la souris
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        triangle31_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' This is the occupancy check on even-numbered tiles. If a disabled one already sits
        ' exactly where this tile landed, the drop is undone. It runs after the neighbour scans
        ' have set their flags but before any window is created. So an occupied slot never opens
        ' an exercise and never increments the counter.
        For h = 1 To 61 Step +1
            For i = 2 To 6 Step +2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        'on ne fait le test que si le triangle etudie est libre
                        If ctrl4.Enabled = False Then

                            ' The even-numbered scan also covers triangle31_6 itself, which was
                            ' disabled when it snapped into place. Without the name check it would
                            ' always match its own position, and every accepted drop would be sent
                            ' back.
                            If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                triangle31_6.Enabled = True
                                triangle31_6.Top = triangle31_1.Top
                                triangle31_6.Left = triangle31_1.Left
                                triangle31_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'on ouvre un objet calculseul tous ces textbox sont remplis de"/"

        If trg1 = 1 Then
            ' The window opens only when the first placement snapped. Rows 2 and 3 are filled only
            ' for the flags set by the later scans.
            c1 = New calculseul
            c1.Show()
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger operand goes first, so the result is never negative.
                ' For example, 3 and 8 give "8 - 3". Equal values take the Else branch, which
                ' shows the same number twice.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If

                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Int(2 * Rnd() + 1) yields 1 or 2,
                ' so the order of the two factors is random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger operand is written first as the dividend. For example, 2
                ' and 8 give "8 : 2".
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's left-edge digit with chiffre1d, this tile's
            ' right operand.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If

                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the upper neighbour's bottom-edge digit with chiffre1h, this tile's top
            ' operand.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4b
                    c1.chiffre6.Text = chiffre1h
                    c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If

                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = ":"
                End If
            End If

            ' A row without a matching neighbour shows "/" in every box. Its result box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If


            ' The total is disabled only when both extra rows are empty, which means the window
            ' holds a single exercise.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets a prefix. For example,
            ' nombrechiffre 3 gives "3 x". Rows left empty get no prefix.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '********************************************************************************************************************************
        'si trg1 = 1 quel que soit la facon dont les triangles de droite est etudié, trg2 passera egalemnt à 1

        If trg1 = 0 Then


            ' Second placement: the tile sits to the left of a neighbour. It is only tried when
            ' the first placement did not snap. After a success the first placement has already
            ' moved the tile, so testing again here would use the snapped position and could open
            ' a second window.
            For a = 1 To 61 Step +1
                For b = 1 To 5 Step +2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'on ne fait le test que si le triangle etudie est libre
                            If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                                'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                                couleur_triangle()
                                ' The window is mirrored here: with the neighbour at Left 100, the
                                ' accepted Left range is 60 to 80. The tile snaps to 70, 30 px to
                                ' the left.
                                If triangle31_6.Top - ctrl.Top <= 10 And triangle31_6.Top - ctrl.Top >= -10 And triangle31_6.Left - (ctrl.Left - 30) <= 10 And triangle31_6.Left - (ctrl.Left - 30) >= -10 Then
                                    'on test la couleur du triangle pour verifier si les couleurs coincident
                                    If couleur = 1 Or couleur = 4 Then
                                        'on cherche le chiffre du triangle pour le donner une valeur
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        'on rend les memes coordonées au triangle de reference que ce lui qu'on veut tester
                                        triangle31_6.Top = ctrl.Top
                                        triangle31_6.Left = ctrl.Left - 30
                                        triangle31_6.Enabled = False
                                        'on passe trg2 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                        trg2 = 1
                                        ' gauche is set only on this left-of-neighbour path.
                                        gauche = 1
                                    Else
                                        'on replace le triangle de reference comme le bouton droit de la souris
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left


                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            If trg2 = 1 Then

                For c = 1 To 61 Step +1
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'on ne fait le test que si le triangle etudie est libre
                                If ctrl2.Enabled = False Then
                                    'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                                    couleur_triangle()
                                    ' The neighbour must lie exactly 30 px to the left. Its right
                                    ' edge ("d") must have colour 2 or 4.
                                    If triangle31_6.Left - 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then
                                        'on test la couleur du triangle pour verifier si les couleurs coincident
                                        If couleur = 2 Or couleur = 4 Then
                                            'on cherche le chiffre du triangle pour le donner une valeur
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                            chiffrage()

                                            chiffre3d = chiffred
                                            'on passe trd2 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                            trd2 = 1
                                        Else
                                            'on replace le triangle de reference comme le bouton droit de la souris
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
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

                For f = 1 To 61 Step +1
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                'on ne fait le test que si le triangle etudie est libre
                                If ctrl3.Enabled = False Then
                                    'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                                    couleur_triangle()


                                    ' The neighbour must lie exactly 53 px above at the same Left.
                                    ' Its bottom edge ("b") must have colour 3 or 4.
                                    If triangle31_6.Top - 53 = ctrl3.Top And triangle31_6.Left = ctrl3.Left Then

                                        'on test la couleur du triangle pour verifier si les couleurs coincident

                                        If couleur = 3 Or couleur = 4 Then
                                            'on cherche le chiffre du triangle pour le donner une valeur
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            'on passe trh2 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                            trh2 = 1
                                        Else

                                            'on replace le triangle de reference comme le bouton droit de la souris
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            For h = 1 To 61 Step +1
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'on ne fait le test que si le triangle etudie est libre
                            If ctrl4.Enabled = False Then

                                ' This is the same self-exclusion as in the first branch.
                                ' triangle31_6 is disabled after snapping and appears in this
                                ' even-numbered scan.
                                If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                    triangle31_6.Enabled = True
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left
                                    triangle31_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                'on ouvre un objet calculseul tous ces textbox sont remplis de"/"
                c2 = New calculseul
                c2.Show()


                ' In this window, row 1 pairs the right-hand neighbour's left-edge digit with
                ' chiffre1d, this tile's right operand.
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If

                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left-hand neighbour's right-edge digit with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If

                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the upper neighbour's bottom-edge digit with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4b
                        c2.chiffre6.Text = chiffre1h
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If

                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = ":"
                    End If
                End If


                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '******************************************************************************************************************************

        'si trg1 = 1 et trg2 = 1 quel que soit la facon dont les triangles de droite est etudié, trg3 passera egalemnt à 1

        If trg1 = 0 And trg2 = 0 Then

            ' Third placement: the tile sits below a neighbour. It runs only when neither earlier
            ' placement snapped. So at most one of trg1, trg2 and trg3 ends at 1, and one drop
            ' opens at most one window.
            For a = 1 To 61 Step +1
                For b = 1 To 5 Step +2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'on ne fait le test que si le triangle etudie est libre
                            If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then
                                'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                                couleur_triangle()
                                ' This tests for a tile 53 px below the neighbour. With the
                                ' neighbour at Top 200 and Left 100, any Top from 243 to 263 and
                                ' any Left from 90 to 110 is accepted. The tile snaps to (100,
                                ' 253).
                                If triangle31_6.Top - ctrl.Top - 53 <= 10 And triangle31_6.Top - ctrl.Top - 53 >= -10 And triangle31_6.Left - ctrl.Left <= 10 And triangle31_6.Left - ctrl.Left >= -10 Then
                                    'on test la couleur du triangle pour verifier si les couleurs coincident
                                    If couleur = 3 Or couleur = 4 Then
                                        'on cherche le chiffre du triangle pour le donner une valeur
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                        chiffrage()

                                        ' The neighbour's bottom-edge digit is stored here. It is
                                        ' paired with chiffre1h, this tile's top operand.
                                        chiffre2b = chiffreb
                                        'on rend les memes coordonées au triangle de reference que ce lui qu'on veut tester
                                        triangle31_6.Top = ctrl.Top + 53
                                        triangle31_6.Left = ctrl.Left
                                        triangle31_6.Enabled = False
                                        'on passe trg3 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                        trg3 = 1
                                    Else
                                        'on replace le triangle de reference comme le bouton droit de la souris
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left


                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                For c = 1 To 61 Step +1
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'on ne fait le test que si le triangle etudie est libre
                                If ctrl2.Enabled = False Then
                                    'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                                    couleur_triangle()

                                    ' The neighbour must lie exactly 30 px to the left. Its right
                                    ' edge ("d") must have colour 2 or 4.
                                    If triangle31_6.Left - 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then
                                        'on test la couleur du triangle pour verifier si les couleurs coincident
                                        If couleur = 2 Or couleur = 4 Then
                                            'on cherche le chiffre du triangle pour le donner une valeur
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                            chiffrage()

                                            chiffre3d = chiffred
                                            'on passe trd3 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                            trd3 = 1
                                        Else

                                            'on replace le triangle de reference comme le bouton droit de la souris
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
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
                For f = 1 To 61 Step +1
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'on ne fait le test que si le triangle etudie est libre
                                If ctrl3.Enabled = False Then
                                    'on cherche le valeur RGB du triangle 31 pour connaitre sa couleur
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    'on appele la sub couleur_triangle pour transformer la variable couleur1 en code rgb pout trouver la couleur du triangle de reference
                                    couleur_triangle()

                                    ' The neighbour must lie exactly 30 px to the right. Its left
                                    ' edge ("g") must have colour 1 or 4.
                                    If triangle31_6.Left + 30 = ctrl3.Left And triangle31_6.Top = ctrl3.Top Then
                                        'on test la couleur du triangle pour verifier si les couleurs coincident
                                        If couleur = 1 Or couleur = 4 Then
                                            'on cherche le chiffre du triangle pour le donner une valeur

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            'on appelle une sub chiffrage qui trouve le chiffre grace  sa valeur RGB, elle le sauvegarde dans la variable chiffreg
                                            chiffrage()

                                            chiffre4g = chiffreg
                                            'on passe trh3 a 1 parce qu'il est impossible de mettre un nombre sur un triangle noir et donc qu'il faut trouver le suivant
                                            trh3 = 1

                                        Else

                                            'on replace le triangle de reference comme le bouton droit de la souris
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61 Step +1
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'on ne fait le test que si le triangle etudie est libre
                            If ctrl4.Enabled = False Then

                                ' This is the same self-exclusion as in the first branch.
                                ' triangle31_6 is disabled after snapping and appears in this
                                ' even-numbered scan.
                                If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                    triangle31_6.Enabled = True
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left
                                    triangle31_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                'on ouvre un objet calculseul tous ces textbox sont remplis de"/"
                c3 = New calculseul
                c3.Show()


                ' In this window, row 1 pairs the upper neighbour's bottom-edge digit with
                ' chiffre1h.
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2b
                    c3.chiffre2.Text = chiffre1h
                    c3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If

                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = ":"
                End If

                ' Row 2 pairs the left-hand neighbour's right-edge digit with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If

                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right-hand neighbour's left-edge digit with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4g
                        c3.chiffre6.Text = chiffre1d
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If

                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '**************************************************************************************************************

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement snapped, so the tile goes back to triangle31_1's position. This covers
            ' drops away from every placed tile and drops too close to socle1.
            triangle31_6.Top = triangle31_1.Top
            triangle31_6.Left = triangle31_1.Left

        End If


        ' This is reached only when no Exit Sub fired. At most one placement flag can be 1, so the
        ' counter rises by exactly one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
