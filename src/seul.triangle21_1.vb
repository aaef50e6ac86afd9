Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle21_1. It tries three placements in a fixed
    ''' order: to the right of a placed triangle, then to the left, then above. The first one that
    ''' snaps wins and opens one calculseul window. A colour mismatch, or a clash with an odd-row
    ''' triangle, sends the piece back to triangle21_2's position and leaves the handler.
    ''' </summary>
    Private Sub triangle21_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_1.MouseUpEvent
        ' The right button only swaps visibility. It returns, so the whole placement check below
        ' does not run on the same release.
        If e.button = 2 Then
            triangle21_1.Visible = False
            triangle21_2.Visible = True
            triangle21_2.BringToFront()
            Exit Sub
        End If

        ' commutateur pour la souris qui est enfoncée et qui libère le triangle dans un seul click et champagne!
        If e.button = 1 Then
            ' Clearing _mouseDown here ends the drag on the same release that triggers the
            ' placement check.
            _mouseDown = False
        End If

        'au depart tout est a zero y compris les triangles
        trg1 = 0
        ' Every flag is cleared on each release. The display blocks read only these flags, so a
        ' value left over from an earlier drop would open the wrong operand rows.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'chiffre intermédiaire au depart 
        chiffre1g = 5 'éviter la division par 0 !
        ' These three values belong to this triangle. chiffre1g pairs with the neighbour on its
        ' left, chiffre1d with the one 30 px to its right, and chiffre1b with the one 53 px below.
        ' All three are non-zero, so none of them can become a zero divisor in a division row.
        chiffre1d = 7
        chiffre1b = 2

        'triangle de gauche
        For a = 1 To 61 'colonnes
            For b = 2 To 6 Step 2 'ligne
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            'position triangle sup < position de triangle1_1 et id de triangle_1 outil < id du triangle 1_1
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" 'decoder
                            ' couleur is read right after this call, so couleur1 must be set
                            ' first. Mid from position 9 drops the 8 letters of "triangle":
                            ' "triangle21_2" gives "coul21_2d". The length 12 only runs to the end
                            ' of the name.
                            couleur_triangle()
                            ' The drop is accepted within 10 px either way of the slot 30 px right
                            ' of the anchor. Example: an anchor at Left 60, Top 200 and a drop at
                            ' Left 95, Top 208 give 95 - 90 = 5 and 8. Both are within range, so
                            ' the piece snaps to Left 90, Top 200.
                            If triangle21_1.Top - ctrl.Top <= 10 And triangle21_1.Top - ctrl.Top >= -10 And triangle21_1.Left - (ctrl.Left + 30) <= 10 And triangle21_1.Left - (ctrl.Left + 30) >= -10 Then
                                'si décalage position X du triangle glissé <10
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage(), since chiffred is
                                    ' read straight after it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" 'coder, techniquement on enregistre le controle 
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle21_1.Top = ctrl.Top
                                    triangle21_1.Left = ctrl.Left + 30
                                    ' Disabled is what every scan treats as "placed". Later scans
                                    ' therefore see this piece as a neighbour, and the odd-row
                                    ' check below finds it under its own name.
                                    triangle21_1.Enabled = False
                                    trg1 = 1
                                Else

                                    ' Colour mismatch: back to triangle21_2's position. Exit Sub
                                    ' skips the counter, Timer2 and the exercise window, so a
                                    ' refused drop is never counted.
                                    triangle21_1.Top = triangle21_2.Top
                                    triangle21_1.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'triangle chiffre du haut à droite du chiffre 1 de gauche
        If trg1 = 1 Then
            ' The neighbour scans run only after a snap. They can use exact equality because
            ' triangle21_1 now sits exactly on the grid (30 px steps across, 53 px per row).
            For c = 1 To 61 'colonnes
                For d = 2 To 6 Step 2 'ligne
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" 'decoder
                                couleur_triangle()
                                If triangle21_1.Left + 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g" 'coder, techniquement on enregistre le controle 
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled must be turned back on here because the first
                                        ' pass disabled the piece when it snapped. Otherwise the
                                        ' returned piece would count as placed.
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        triangle21_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'triangle chiffre du bas à droite du chiffre 1 de gauche
        If trg1 = 1 Then
            For f = 1 To 61 'colonnes
                For g = 2 To 6 Step 2 'ligne
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" 'decoder
                                couleur_triangle()
                                ' This looks for the triangle exactly one row below, at the same
                                ' Left. Its "h" side pairs with chiffre1b.
                                If triangle21_1.Top + 53 = ctrl3.Top And triangle21_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h" 'coder, techniquement on enregistre le controle 
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        triangle21_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'triangle resultat
        For h = 1 To 61 'colonnes
            ' Only odd rows are checked here; even rows are the anchors scanned above. Any placed
            ' odd-row triangle at exactly this spot refuses the drop, even when no snap happened.
            For i = 1 To 5 Step 2 'ligne
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle21_1 is itself named in this scan (column 21, row 1), and
                            ' after snapping it is disabled and sits at its own Top and Left.
                            ' Without the name exclusion, every snap would be rejected here.
                            If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_1" Then
                                'si le résultat apparait trop tôt
                                triangle21_1.Enabled = True
                                triangle21_1.Top = triangle21_2.Top
                                triangle21_1.Left = triangle21_2.Left
                                triangle21_1.Enabled = True
                                Exit Sub
                                'si le résultat est déjà présent
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'affichage des calculs et du résultat du triangle chiffre de gauche
        If trg1 = 1 Then
            'affichage du triangle de résultat (dont le nom est calculseul)
            Dim form5 As New calculseul
            form5.Show()
            Timer2.Enabled = True 'Lance le timer2 pour enregistrer le compteur et les essais ratés.
            'La retenue multiple du chiffre pivot est active
            valide.Text = "1"

            'Appel des chiffres pour le tablier
            If operation = 1 Then 'addition
                ' Each row pairs the two values on the touching sides: the left anchor's chiffre2d
                ' with this triangle's chiffre1g.
                form5.chiffre1.Text = chiffre2d 'chiffre N°2 a se retrouver a droite donc chiffre2d
                form5.chiffre2.Text = chiffre1g 'chiffre N°1 a se retrouver a gauche donc chiffre1g
                form5.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
                ' The larger value goes first, so the difference is never negative. When the two
                ' are equal, chiffre1g goes first and the result is 0.
                If chiffre2d > chiffre1g Then ''j'organise le tablier pour ne pas avoir de retenue dans la soustraction 
                    form5.chiffre1.Text = chiffre2d
                    form5.chiffre2.Text = chiffre1g
                Else
                    form5.chiffre1.Text = chiffre1g
                    form5.chiffre2.Text = chiffre2d
                End If
                form5.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                'Pour ne pas afficher deux fois le même tablier, j'utilise ce moyen:
                Randomize()
                ' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2 with
                ' equal chance. The factor order is swapped half the time.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    form5.chiffre1.Text = chiffre2d
                    form5.chiffre2.Text = chiffre1g
                Else
                    form5.chiffre1.Text = chiffre1g
                    form5.chiffre2.Text = chiffre2d
                End If
                form5.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                ' The larger value becomes the dividend. This only orders the operands; it does
                ' not make the division exact.
                If chiffre2d > chiffre1g Then
                    form5.chiffre1.Text = chiffre2d
                    form5.chiffre2.Text = chiffre1g
                Else
                    form5.chiffre1.Text = chiffre1g
                    form5.chiffre2.Text = chiffre2d
                End If
                form5.signe1.Text = ":"
            End If
            'affichage des calculs et du résultat du triangle chiffre de haut à droite du chiffre pivot
            If trd1 = 1 Then
                ' The second row is filled only when the triangle at +30 was found and matched. It
                ' pairs that triangle's chiffre3g with chiffre1d.
                If operation = 1 Then
                    form5.chiffre3.Text = chiffre3g
                    form5.chiffre4.Text = chiffre1d
                    form5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form5.chiffre3.Text = chiffre3g
                        form5.chiffre4.Text = chiffre1d
                    Else
                        form5.chiffre3.Text = chiffre1d
                        form5.chiffre4.Text = chiffre3g
                    End If
                    form5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    'affichage des chiffres dans l'ordre 1 fois sur deux.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form5.chiffre3.Text = chiffre3g
                        form5.chiffre4.Text = chiffre1d
                    Else
                        form5.chiffre3.Text = chiffre1d
                        form5.chiffre4.Text = chiffre3g
                    End If
                    form5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form5.chiffre3.Text = chiffre3g
                        form5.chiffre4.Text = chiffre1d
                    Else
                        form5.chiffre3.Text = chiffre1d
                        form5.chiffre4.Text = chiffre3g
                    End If
                    form5.signe2.Text = ":"
                End If
            End If
            'affichage des calculs et du résultat du triangle chiffre de bas à droite du chiffre pivot
            If trh1 = 1 Then
                ' The third row pairs the lower triangle's chiffre4h with chiffre1b.
                If operation = 1 Then
                    form5.chiffre5.Text = chiffre4h
                    form5.chiffre6.Text = chiffre1b
                    form5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form5.chiffre5.Text = chiffre4h
                        form5.chiffre6.Text = chiffre1b
                    Else
                        form5.chiffre5.Text = chiffre1b
                        form5.chiffre6.Text = chiffre4h
                    End If
                    form5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    'affichage des chiffres dans l'ordre 1 fois sur deux.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form5.chiffre5.Text = chiffre4h
                        form5.chiffre6.Text = chiffre1b
                    Else
                        form5.chiffre5.Text = chiffre1b
                        form5.chiffre6.Text = chiffre4h
                    End If
                    form5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        form5.chiffre5.Text = chiffre4h
                        form5.chiffre6.Text = chiffre1b
                    Else
                        form5.chiffre5.Text = chiffre1b
                        form5.chiffre6.Text = chiffre4h
                    End If
                    form5.signe3.Text = ":"
                End If
            End If

            'controle si les résultats du triangle chiffre de gauche et de ce qui est entouré doivent être affichés
            If trd1 = 0 Then 'triangle de gauche
                ' "/" marks a row with no neighbour. The disabled result box keeps the pupil from
                ' answering a row that does not exist.
                form5.chiffre3.Text = "/"
                form5.chiffre4.Text = "/"
                form5.resultat2.Text = "/"
                form5.resultat2.Enabled = False
            End If

            If trh1 = 0 Then 'triangle de gauche
                form5.chiffre5.Text = "/"
                form5.chiffre6.Text = "/"
                form5.resultat3.Text = "/"
                form5.resultat3.Enabled = False
            End If

            ' The total is switched off only when the first row is the sole exercise.
            If trd1 = 0 And trh1 = 0 Then
                form5.total.Text = "/"
                form5.total.Enabled = False
            End If

            ' m1 and m2 are always prefixed, because the first row always exists once the window
            ' opens. The other pairs get the prefix only when their neighbour was found.
            If chiffremultiple = 1 Then
                form5.m1.Text = nombrechiffre & " x"
                form5.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form5.m3.Text = nombrechiffre & " x"
                    form5.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form5.m5.Text = nombrechiffre & " x"
                    form5.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        'Vérification à droite
        If trg1 = 0 Then

            ' This second placement is tried only when no snap to the right happened. Here the
            ' slot is 30 px left of the anchor, and the anchor's "g" side is read.
            For a = 1 To 61 'colonnes
                For b = 2 To 6 Step 2 'ligne
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Only anchors lying at least one triangle1_1 height above socle1's
                            ' top are considered. Lower controls are never snapped to.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'position triangle sup < position de triangle1_1 et id de triangle_1 outil < id du triangle 1_1
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" 'decoder
                                couleur_triangle()
                                ' Same ±10 px tolerance, mirrored. Example: an anchor at Left 120
                                ' means a target of Left 90, so drops between Left 80 and 100
                                ' snap.
                                If triangle21_1.Top - ctrl.Top <= 10 And triangle21_1.Top - ctrl.Top >= -10 And triangle21_1.Left - (ctrl.Left - 30) <= 10 And triangle21_1.Left - (ctrl.Left - 30) >= -10 Then
                                    'si décalage position X du triangle glissé <10
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g" 'coder, techniquement on enregistre le controle 
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_1.Top = ctrl.Top
                                        triangle21_1.Left = ctrl.Left - 30
                                        triangle21_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else

                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'idem triangle du haut à droite
            If trg2 = 1 Then
                For c = 1 To 61 'colonnes
                    For d = 2 To 6 Step 2 'ligne
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'decoder
                                    couleur_triangle()
                                    ' triangle21_1 now sits 30 px left of its anchor, so this
                                    ' looks 60 px left of that anchor for the next neighbour.
                                    If triangle21_1.Left - 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'coder, techniquement on enregistre le controle 
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle chiffre du bas à droite du chiffre 1 de gauche
            If trg2 = 1 Then
                For f = 1 To 61 'colonnes
                    For g = 2 To 6 Step 2 'ligne
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" 'decoder
                                    couleur_triangle()
                                    If triangle21_1.Top + 53 = ctrl3.Top And triangle21_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h" 'coder, techniquement on enregistre le controle 
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle resultat de droite
            For h = 1 To 61 'colonnes
                For i = 1 To 5 Step 2 'ligne
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_1" Then

                                    'si le résultat apparait trop tôt
                                    triangle21_1.Enabled = True
                                    triangle21_1.Top = triangle21_2.Top
                                    triangle21_1.Left = triangle21_2.Left
                                    triangle21_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul du résultat de droite
            If trg2 = 1 Then
                'affichage du triangle de résultat (dont le nom est calculseul)
                Dim form6 As New calculseul
                form6.Show()
                Timer2.Enabled = True 'Lance le timer2 pour enregistrer le compteur et les essais ratés.
                'La retenue multiple du chiffre pivot est active
                valide.Text = "1"
                'Appel des chiffres pour le tablier
                If operation = 1 Then 'addition
                    ' This pairs the right anchor's chiffre2g with this triangle's chiffre1d,
                    ' mirroring the first window.
                    form6.chiffre1.Text = chiffre2g
                    form6.chiffre2.Text = chiffre1d
                    form6.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2g > chiffre1d Then ''j'organise le tablier pour ne pas avoir de retenue dans la soustraction 
                        form6.chiffre1.Text = chiffre2g
                        form6.chiffre2.Text = chiffre1d
                    Else
                        form6.chiffre1.Text = chiffre1d
                        form6.chiffre2.Text = chiffre2g
                    End If
                    form6.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    'Pour ne pas afficher deux fois le même tablier, j'utilise ce moyen:
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form6.chiffre1.Text = chiffre2g
                        form6.chiffre2.Text = chiffre1d
                    Else
                        form6.chiffre1.Text = chiffre1d
                        form6.chiffre2.Text = chiffre2g
                    End If
                    form6.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        form6.chiffre1.Text = chiffre2g
                        form6.chiffre2.Text = chiffre1d
                    Else
                        form6.chiffre1.Text = chiffre1d
                        form6.chiffre2.Text = chiffre2g
                    End If
                    form6.signe1.Text = ":"
                End If
                'affichage des calculs et du résultat du triangle chiffre de gauche
                If trd2 = 1 Then 'triangle de droite
                    If operation = 1 Then
                        form6.chiffre3.Text = chiffre3d
                        form6.chiffre4.Text = chiffre1g
                        form6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form6.chiffre3.Text = chiffre3d
                            form6.chiffre4.Text = chiffre1g
                        Else
                            form6.chiffre3.Text = chiffre1g
                            form6.chiffre4.Text = chiffre3d
                        End If
                        form6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'affichage des chiffres dans l'ordre 1 fois sur deux.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form6.chiffre3.Text = chiffre3d
                            form6.chiffre4.Text = chiffre1g
                        Else
                            form6.chiffre3.Text = chiffre1g
                            form6.chiffre4.Text = chiffre3d
                        End If
                        form6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form6.chiffre3.Text = chiffre3d
                            form6.chiffre4.Text = chiffre1g
                        Else
                            form6.chiffre3.Text = chiffre1g
                            form6.chiffre4.Text = chiffre3d
                        End If
                        form6.signe2.Text = ":"
                    End If
                End If
                'affichage des calculs et du résultat du triangle chiffre de gauche
                If trh2 = 1 Then
                    If operation = 1 Then
                        form6.chiffre5.Text = chiffre4h
                        form6.chiffre6.Text = chiffre1b
                        form6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form6.chiffre5.Text = chiffre4h
                            form6.chiffre6.Text = chiffre1b
                        Else
                            form6.chiffre5.Text = chiffre1b
                            form6.chiffre6.Text = chiffre4h
                        End If
                        form6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'affichage des chiffres dans l'ordre 1 fois sur deux.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form6.chiffre5.Text = chiffre4h
                            form6.chiffre6.Text = chiffre1b
                        Else
                            form6.chiffre5.Text = chiffre1b
                            form6.chiffre6.Text = chiffre4h
                        End If
                        form6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form6.chiffre5.Text = chiffre4h
                            form6.chiffre6.Text = chiffre1b
                        Else
                            form6.chiffre5.Text = chiffre1b
                            form6.chiffre6.Text = chiffre4h
                        End If
                        form6.signe3.Text = ":"
                    End If
                End If

                'controle si les résultats du triangle chiffre de gauche et de ce qui est entouré doivent être affichés
                If trd2 = 0 Then 'triangle de gauche
                    form6.chiffre3.Text = "/"
                    form6.chiffre4.Text = "/"
                    form6.resultat2.Text = "/"
                    form6.resultat2.Enabled = False
                End If

                If trh2 = 0 Then 'triangle de gauche
                    form6.chiffre5.Text = "/"
                    form6.chiffre6.Text = "/"
                    form6.resultat3.Text = "/"
                    form6.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    form6.total.Text = "/"
                    form6.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    form6.m1.Text = nombrechiffre & " x"
                    form6.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form6.m3.Text = nombrechiffre & " x"
                        form6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form6.m5.Text = nombrechiffre & " x"
                        form6.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'controle position en haut à gauche du triangle 1 
        If trg1 = 0 And trg2 = 0 Then

            ' The third placement is tried only when neither side snap happened: the piece goes
            ' directly above an even-row anchor, against its "h" side.
            For a = 1 To 61 'colonnes
                For b = 2 To 6 Step 2 'ligne
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'position triangle sup < position de triangle1_1 et id de triangle_1 outil < id du triangle 1_1
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h" 'decoder
                                couleur_triangle()
                                ' The target Top is 53 px above the anchor. Example: an anchor at
                                ' Top 253 and a drop at Top 205 give 205 - 253 + 53 = 5, which is
                                ' within 10, so the piece snaps to Top 200.
                                If triangle21_1.Top - ctrl.Top + 53 <= 10 And triangle21_1.Top - ctrl.Top + 53 >= -10 And triangle21_1.Left - ctrl.Left <= 10 And triangle21_1.Left - ctrl.Left >= -10 Then
                                    'si décalage position X du triangle glissé <10
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h" 'coder, techniquement on enregistre le controle 
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap subtracts the same 53 px row height the
                                        ' tolerance test used, so the piece lands exactly one row
                                        ' above.
                                        triangle21_1.Top = ctrl.Top - 53
                                        triangle21_1.Left = ctrl.Left
                                        triangle21_1.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle21_1.Top = triangle21_2.Top
                                        triangle21_1.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'idem triangle du haut à droite
            If trg3 = 1 Then
                For c = 1 To 61 'colonnes
                    For d = 2 To 6 Step 2 'ligne
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'decoder
                                    couleur_triangle()
                                    If triangle21_1.Left - 30 = ctrl2.Left And triangle21_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'coder, techniquement on enregistre le controle 
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'idem triangle du bas à droite
            If trg3 = 1 Then
                For f = 1 To 61 'colonnes
                    For g = 2 To 6 Step 2 'ligne
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" 'decoder
                                    couleur_triangle()
                                    If triangle21_1.Left + 30 = ctrl3.Left And triangle21_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g" 'coder, techniquement on enregistre le controle 
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_1.Top = triangle21_2.Top
                                            triangle21_1.Left = triangle21_2.Left
                                            triangle21_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle resultat de droite
            For h = 1 To 61 'colonnes
                For i = 1 To 5 Step 2 'ligne
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_1.Top = ctrl4.Top And triangle21_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_1" Then

                                    'si le résultat apparait trop tôt
                                    triangle21_1.Enabled = True
                                    triangle21_1.Top = triangle21_2.Top
                                    triangle21_1.Left = triangle21_2.Left
                                    triangle21_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' At most one of form5, form6 and form9 opens per release, because the three placement
            ' blocks exclude one another.
            If trg3 = 1 Then
                'affichage du triangle de résultat (dont le nom est calculseul)
                Dim form9 As New calculseul
                form9.Show()
                Timer2.Enabled = True 'Lance le timer2 pour enregistrer le compteur et les essais ratés.
                'La retenue multiple du chiffre pivot est active
                valide.Text = "1"
                'Appel des chiffres pour le tablier
                If operation = 1 Then 'addition
                    form9.chiffre1.Text = chiffre2h
                    form9.chiffre2.Text = chiffre1b
                    form9.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2h > chiffre1b Then ''j'organise le tablier pour ne pas avoir de retenue dans la soustraction 
                        form9.chiffre1.Text = chiffre2h
                        form9.chiffre2.Text = chiffre1b
                    Else
                        form9.chiffre1.Text = chiffre1b
                        form9.chiffre2.Text = chiffre2h
                    End If
                    form9.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    'Pour ne pas afficher deux fois le même tablier, j'utilise ce moyen:
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form9.chiffre1.Text = chiffre2h
                        form9.chiffre2.Text = chiffre1b
                    Else
                        form9.chiffre1.Text = chiffre1b
                        form9.chiffre2.Text = chiffre2h
                    End If
                    form9.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then
                        form9.chiffre1.Text = chiffre2h
                        form9.chiffre2.Text = chiffre1b
                    Else
                        form9.chiffre1.Text = chiffre1b
                        form9.chiffre2.Text = chiffre2h
                    End If
                    form9.signe1.Text = ":"
                End If
                'affichage des calculs et du résultat du triangle chiffre de gauche
                If trd3 = 1 Then
                    If operation = 1 Then
                        form9.chiffre3.Text = chiffre3d
                        form9.chiffre4.Text = chiffre1g
                        form9.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form9.chiffre3.Text = chiffre3d
                            form9.chiffre4.Text = chiffre1g
                        Else
                            form9.chiffre3.Text = chiffre1g
                            form9.chiffre4.Text = chiffre3d
                        End If
                        form9.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'affichage des chiffres dans l'ordre 1 fois sur deux.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form9.chiffre3.Text = chiffre3d
                            form9.chiffre4.Text = chiffre1g
                        Else
                            form9.chiffre3.Text = chiffre1g
                            form9.chiffre4.Text = chiffre3d
                        End If
                        form9.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form9.chiffre3.Text = chiffre3d
                            form9.chiffre4.Text = chiffre1g
                        Else
                            form9.chiffre3.Text = chiffre1g
                            form9.chiffre4.Text = chiffre3d
                        End If
                        form9.signe2.Text = ":"
                    End If
                End If
                'affichage des calculs et du résultat du triangle chiffre de gauche
                If trh3 = 1 Then
                    If operation = 1 Then
                        form9.chiffre5.Text = chiffre4h
                        form9.chiffre6.Text = chiffre1b
                        form9.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form9.chiffre5.Text = chiffre4h
                            form9.chiffre6.Text = chiffre1b
                        Else
                            form9.chiffre5.Text = chiffre1b
                            form9.chiffre6.Text = chiffre4h
                        End If
                        form9.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'affichage des chiffres dans l'ordre 1 fois sur deux.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form9.chiffre5.Text = chiffre4h
                            form9.chiffre6.Text = chiffre1b
                        Else
                            form9.chiffre5.Text = chiffre1b
                            form9.chiffre6.Text = chiffre4h
                        End If
                        form9.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form9.chiffre5.Text = chiffre4h
                            form9.chiffre6.Text = chiffre1b
                        Else
                            form9.chiffre5.Text = chiffre1b
                            form9.chiffre6.Text = chiffre4h
                        End If
                        form9.signe3.Text = ":"
                    End If
                End If

                'controle si les résultats du triangle chiffre de gauche et de ce qui est entouré doivent être affichés
                If trd3 = 0 Then 'triangle de gauche
                    form9.chiffre3.Text = "/"
                    form9.chiffre4.Text = "/"
                    form9.resultat2.Text = "/"
                    form9.resultat2.Enabled = False
                End If

                If trh3 = 0 Then 'triangle de gauche
                    form9.chiffre5.Text = "/"
                    form9.chiffre6.Text = "/"
                    form9.resultat3.Text = "/"
                    form9.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    form9.total.Text = "/"
                    form9.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    form9.m1.Text = nombrechiffre & " x"
                    form9.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form9.m3.Text = nombrechiffre & " x"
                        form9.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form9.m5.Text = nombrechiffre & " x"
                        form9.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If





        ' Exactly one of the three flags can be 1, so the counter rises by one per accepted drop.
        ' All refusals left through Exit Sub before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If 'fin si les trois triangles gauche de gauche à droite ne sont pas à zéro

        'si les 3 trg ne sont pas définis comme étant à 1 (=> l'erreur n'est pas coutée) on refixe sa position à zero.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Nothing snapped and nothing was refused: the piece goes back to triangle21_2's
            ' position instead of staying where it was dropped.
            triangle21_1.Top = triangle21_2.Top
            triangle21_1.Left = triangle21_2.Left
        End If

    End Sub

End Class
