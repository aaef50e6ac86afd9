Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' This is the drop handler for triangle59_3. It tries three placements in turn: right of a
    ''' placed piece, left of one, then above one, and it stops at the first that finds an anchor.
    ''' After a snap it checks the other neighbours and rejects a spot that is already taken. It
    ''' then opens a calculseul window with one row per touching pair and bumps the counter.
    ''' </summary>
    Private Sub triangle59_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_3.MouseUpEvent
        ' The right button swaps triangle59_3 for triangle59_4 and brings it to the front. The
        ' method returns here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle59_3.Visible = False
            triangle59_4.Visible = True
            triangle59_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' _mouseDown is cleared only on a left release.
            _mouseDown = False
        End If
        ' These flags are shared fields, not locals, so they are cleared on every release. A value
        ' left over from an earlier drop would otherwise open a window or bump the counter for
        ' this one. The suffixes 1, 2 and 3 match the first, second and third placement attempt.
        ' trg marks that an anchor was found, trd a side neighbour, and trh the neighbour 53
        ' pixels lower.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers carried by this piece: left side 9, right side 1, bottom 3.
        ' Each one is paired with the value read from the touching side of a neighbour to build
        ' one row of the exercise.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 3

        ' The anchor search builds every name triangle{a}_{b}, with a from 1 to 61 and b in 2, 4,
        ' 6, and compares it against every control of Panel1. Each scan therefore walks
        ' Panel1.Controls 183 times. The scan does not stop on a match, so after a snap the later
        ' pieces are compared against the new position.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece that has already been placed, since this
                        ' handler disables triangle59_3 when it snaps. Only pieces whose Top lies
                        ' more than one triangle1_1 height above socle1's Top can serve as an
                        ' anchor. Pieces lower than that are never snapped to.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-letter prefix "triangle" and keeps
                            ' the rest, because Mid stops at the end of a shorter string. For
                            ' "triangle12_4" it gives "12_4", so couleur1 becomes "coul12_4d".
                            ' couleur_triangle() is read through couleur right after the call, so
                            ' couleur1 must be set before every call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 pixels on both axes around the spot just
                            ' right of a placed piece, which is that piece's Left plus 30 at the
                            ' same Top. With a piece at Left 100, Top 200, a drop at Left 135, Top
                            ' 195 gives differences of 5 and -5. The drop is accepted and the
                            ' piece moves to Left 130, Top 200.
                            If triangle59_3.Top - ctrl.Top <= 10 And triangle59_3.Top - ctrl.Top >= -10 And triangle59_3.Left - (ctrl.Left + 30) <= 10 And triangle59_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The right side of the anchor must have colour code 2 or 4. Any
                                ' other code sends the piece back to triangle59_2's position and
                                ' leaves at once, so no window opens and the counter stays the
                                ' same.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' chiffre is set before chiffrage() and chiffred is read after
                                    ' it; the other sides follow the same pattern with chiffreg
                                    ' and chiffreh.
                                    chiffre2d = chiffred

                                    ' The snap copies the anchor's exact coordinates, so the exact
                                    ' comparisons below (Left ± 30, Top + 53) line up. Setting
                                    ' Enabled to False makes this piece count as placed in the
                                    ' scans of later drops.
                                    triangle59_3.Top = ctrl.Top
                                    triangle59_3.Left = ctrl.Left + 30
                                    triangle59_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This is the starting spot, given by the position of
                                    ' triangle59_2.
                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next
        Next
        'Fin du test du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1

        If trg1 = 1 Then
            For c = 1 To 61 'Ouverture de la boucle 'c' à la longueur de ligne du alvatra c'est à dire 61
                For d = 2 To 6 Step 2 'Ouverture de la boucle 'd' pour chaque stade de la case 2 --> 4 --> 6 par pas de 2 puisqu'il y a trois stades
                    triangle2 = "triangle" & c & "_" & d 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                    For Each ctrl2 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                        If ctrl2.Name = triangle2 Then 'Si les deux noms correspondent
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'On cherche la couleur à gauche du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1
                                couleur_triangle()

                                ' Exact positions are compared here, with no tolerance, because
                                ' triangle59_3 has already been snapped onto the grid. A placed
                                ' piece 30 pixels to the right touches the right side of the new
                                ' piece, and its left colour must be 1, 2, 3 or 4.
                                If triangle59_3.Left + 30 = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        'IL CONVIENT DONC QUE LES 13 TRIANGLES SUPERIEURS SOIENT VERIFIES CAR IL SE PEUT QUE LE PREMIER 
                                        'jusqu'à ce niveau corresponde à un chiffre non concerné par le partage.
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        ' A rejection after a snap must undo that snap. The piece
                                        ' goes back to triangle59_2's position and Enabled is set
                                        ' back to True so it can be dragged again. The flags are
                                        ' left as they are because every release clears them at
                                        ' the start.
                                        triangle59_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        'Fin du test du triangle à gauche du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1

        If trg1 = 1 Then
            For f = 1 To 61 'Ouverture de la boucle 'f' à la longueur de ligne du alvatra c'est à dire 61
                For g = 2 To 6 Step 2 'Ouverture de la boucle 'g' pour chaque stade de la case 2 --> 4 --> 6 par pas de 2 puisqu'il y a trois stades
                    triangle3 = "triangle" & f & "_" & g 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                    For Each ctrl3 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                        If ctrl3.Name = triangle3 Then 'Si les deux noms correspondent
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'On cherche la couleur en-dessous du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1
                                couleur_triangle()

                                ' A placed piece exactly 53 pixels lower at the same Left is the
                                ' lower neighbour, and its h colour must be 3 or 4.
                                If triangle59_3.Top + 53 = ctrl3.Top And triangle59_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        'IL CONVIENT DONC QUE LES 13 TRIANGLES SUPERIEURS SOIENT VERIFIES CAR IL SE PEUT QUE LE PREMIER 
                                        'jusqu'à ce niveau corresponde à un chiffre non concerné par le partage.
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        triangle59_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        'Fin du test du triangle en-dessous du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1


        'On teste maintenant si un triangle se trouve déjà à l'emplacement. Si c'est le cas, le triangle en cours n'est plus déplaçable ! 
        For h = 1 To 61 'Ouverture de la boucle 'h' à la longueur de ligne du alvatra c'est à dire 61
            For i = 1 To 5 Step 2 'Ouverture de la boucle 'i' pour chaque stade de la ligne 1 --> 3 --> 5 par pas de 2 
                triangle4 = "triangle" & h & "_" & i 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                For Each ctrl4 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                    If ctrl4.Name = triangle4 Then 'Si les deux noms correspondent
                        If ctrl4.Enabled = False Then
                            ' Any other placed piece already sitting at exactly this position
                            ' blocks the drop. This scan uses the odd suffixes 1, 3 and 5, so the
                            ' name test against "triangle59_3" stops the moving piece from
                            ' blocking itself.
                            If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                'On suppose que la valeur à additionner est déjà dans la case. Ple triangle59_3 ne peut par conséquent bénéficier que d'un seul
                                'triangle pour avoir le droit de la lâcher au dessus de lui. Il y aura autant d'enabled=true que de triangle posé
                                'ceci est valable pour tous les calculs.
                                triangle59_3.Enabled = True

                                triangle59_3.Top = triangle59_2.Top
                                triangle59_3.Left = triangle59_2.Left
                                triangle59_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        'Fin du test pour savoir si le triangle cliqué peut être posé à l'emplacement désiré

        If trg1 = 1 Then
            ' F1 is opened with Show, which does not wait for the window to close. This method
            ' keeps running and fills the fields of the open window, and the counter below is
            ' updated without waiting for an answer.
            Dim F1 As calculseul = New calculseul
            F1.Show()

            If operation = 1 Then
                ' Row one pairs the anchor's d value with this piece's left value 9; these two
                ' sides touch when the piece sits to the right of the anchor.
                F1.chiffre1.Text = chiffre2d
                F1.chiffre2.Text = chiffre1g
                F1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the expected answer is never
                ' negative. On equal values the else branch runs, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    F1.chiffre1.Text = chiffre2d
                    F1.chiffre2.Text = chiffre1g
                Else
                    F1.chiffre1.Text = chiffre1g
                    F1.chiffre2.Text = chiffre2d
                End If
                F1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2 with equal chance. This only picks which factor is
                ' written first, since the product is the same either way.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    F1.chiffre1.Text = chiffre2d
                    F1.chiffre2.Text = chiffre1g
                Else
                    F1.chiffre1.Text = chiffre1g
                    F1.chiffre2.Text = chiffre2d
                End If
                F1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger value becomes the dividend, so the quotient is at least
                ' 1.
                If chiffre2d > chiffre1g Then
                    F1.chiffre1.Text = chiffre2d
                    F1.chiffre2.Text = chiffre1g
                Else
                    F1.chiffre1.Text = chiffre1g
                    F1.chiffre2.Text = chiffre2d
                End If
                F1.signe1.Text = ":"
            End If

            If trd1 = 1 Then
                If operation = 1 Then
                    ' Row two pairs the right-hand neighbour's g value with this piece's right
                    ' value 1.
                    F1.chiffre3.Text = chiffre3g
                    F1.chiffre4.Text = chiffre1d
                    F1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        F1.chiffre3.Text = chiffre3g
                        F1.chiffre4.Text = chiffre1d
                    Else
                        F1.chiffre3.Text = chiffre1d
                        F1.chiffre4.Text = chiffre3g
                    End If
                    F1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        F1.chiffre3.Text = chiffre3g
                        F1.chiffre4.Text = chiffre1d
                    Else
                        F1.chiffre3.Text = chiffre1d
                        F1.chiffre4.Text = chiffre3g
                    End If
                    F1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        F1.chiffre3.Text = chiffre3g
                        F1.chiffre4.Text = chiffre1d
                    Else
                        F1.chiffre3.Text = chiffre1d
                        F1.chiffre4.Text = chiffre3g
                    End If
                    F1.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then
                If operation = 1 Then
                    ' Row three pairs the lower neighbour's h value with this piece's bottom value
                    ' 3.
                    F1.chiffre5.Text = chiffre4h
                    F1.chiffre6.Text = chiffre1b
                    F1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        F1.chiffre5.Text = chiffre4h
                        F1.chiffre6.Text = chiffre1b
                    Else
                        F1.chiffre5.Text = chiffre1b
                        F1.chiffre6.Text = chiffre4h
                    End If
                    F1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        F1.chiffre5.Text = chiffre4h
                        F1.chiffre6.Text = chiffre1b
                    Else
                        F1.chiffre5.Text = chiffre1b
                        F1.chiffre6.Text = chiffre4h
                    End If
                    F1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        F1.chiffre5.Text = chiffre4h
                        F1.chiffre6.Text = chiffre1b
                    Else
                        F1.chiffre5.Text = chiffre1b
                        F1.chiffre6.Text = chiffre4h
                    End If
                    F1.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour is filled with "/" and its answer box is disabled,
            ' so only the paired rows can be answered.
            If trd1 = 0 Then
                F1.chiffre3.Text = "/"
                F1.chiffre4.Text = "/"
                F1.resultat2.Text = "/"
                F1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                F1.chiffre5.Text = "/"
                F1.chiffre6.Text = "/"
                F1.resultat3.Text = "/"
                F1.resultat3.Enabled = False
            End If
            ' A total only makes sense when at least two rows are open. With just the first row,
            ' the total box is marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                F1.total.Text = "/"
                F1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand is prefixed with nombrechiffre and " x".
            ' Only rows that were filled get the prefix, so the "/" rows stay bare.
            If chiffremultiple = 1 Then
                F1.m1.Text = nombrechiffre & " x"
                F1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    F1.m3.Text = nombrechiffre & " x"
                    F1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    F1.m5.Text = nombrechiffre & " x"
                    F1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' The left-side attempt runs only when no anchor was found on the right. Here the piece is
        ' placed 30 pixels left of the anchor, and the anchor's left colour may be any of 1 to 4.
        If trg1 = 0 Then
            'Création du triangle à gauche si trg1<>1

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle59_3.Top - ctrl.Top <= 10 And triangle59_3.Top - ctrl.Top >= -10 And triangle59_3.Left - (ctrl.Left - 30) <= 10 And triangle59_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle59_3.Top = ctrl.Top
                                        triangle59_3.Left = ctrl.Left - 30
                                        triangle59_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt.
                                        gauche = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            If trg2 = 1 Then
                'Si le triangle posé à la ligne 1 et à la colonne 1 était posé à gauche alors
                'Pour tous les 61 nombres de la ligne du alvatra, la couleur du triangle supérieur doit être vérifiée
                For c = 1 To 61 'Ouverture de la boucle 'c' à la longueur de ligne du alvatra c'est à dire 61
                    For d = 2 To 6 Step 2 'Ouverture de la boucle 'd' pour chaque stade de la case 2 --> 4 --> 6 par pas de 2 puisqu'il y a trois stades
                        triangle2 = "triangle" & c & "_" & d 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                        For Each ctrl2 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                            If ctrl2.Name = triangle2 Then 'Si les deux noms correspondent
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'On cherche la couleur à droite du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1
                                    couleur_triangle()

                                    ' In this attempt the side neighbour is a placed piece 30
                                    ' pixels to the left. Its right colour must be 2 or 4, the
                                    ' same rule as for a right-hand anchor.
                                    If triangle59_3.Left - 30 = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            'IL CONVIENT DONC QUE LES 13 TRIANGLES SUPERIEURS SOIENT VERIFIES CAR IL SE PEUT QUE LE PREMIER 
                                            'jusqu'à ce niveau corresponde à un chiffre non concerné par le partage.
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            'Fin du test du triangle à droite du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1


            If trg2 = 1 Then
                For f = 1 To 61 'Ouverture de la boucle 'f' à la longueur de ligne du alvatra c'est à dire 61
                    For g = 2 To 6 Step 2 'Ouverture de la boucle 'g' pour chaque stade de la case 2 --> 4 --> 6 par pas de 2 puisqu'il y a trois stades
                        triangle3 = "triangle" & f & "_" & g 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                        For Each ctrl3 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                            If ctrl3.Name = triangle3 Then 'Si les deux noms correspondent
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'On cherche la couleur en-dessous du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1
                                    couleur_triangle()

                                    If triangle59_3.Top + 53 = ctrl3.Top And triangle59_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            'IL CONVIENT DONC QUE LES 13 TRIANGLES SUPERIEURS SOIENT VERIFIES CAR IL SE PEUT QUE LE PREMIER 
                                            'jusqu'à ce niveau corresponde à un chiffre non concerné par le partage.
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            'Fin du test du triangle en-dessous du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1

            For h = 1 To 61 'Ouverture de la boucle 'h' à la longueur de ligne du alvatra c'est à dire 61
                For i = 1 To 5 Step 2 'Ouverture de la boucle 'i' pour chaque stade de la ligne 1 --> 3 --> 5 par pas de 2
                    triangle4 = "triangle" & h & "_" & i 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                    For Each ctrl4 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                        If ctrl4.Name = triangle4 Then 'Si les deux noms correspondent
                            If ctrl4.Enabled = False Then
                                If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                    'On suppose que la valeur à additionner est déjà dans la case. Ple triangle59_3 ne peut par conséquent bénéficier que d'un seul
                                    'triangle pour avoir le droit de la lâcher au dessus de lui. Il y aura autant d'enabled=true que de triangle posé
                                    'ceci est valable pour tous les calculs.
                                    triangle59_3.Enabled = True

                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    triangle59_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            'Fin du test pour savoir si le triangle cliquet peut être posé à l'emplacement désiré

            If trg2 = 1 Then
                Dim F1 As calculseul = New calculseul
                F1.Show()

                If operation = 1 Then
                    ' This mirrors the right-hand case. Row one pairs the anchor's g value with
                    ' this piece's right value 1, and row two pairs the left neighbour's d value
                    ' with the left value 9.
                    F1.chiffre1.Text = chiffre2g
                    F1.chiffre2.Text = chiffre1d
                    F1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        F1.chiffre1.Text = chiffre2g
                        F1.chiffre2.Text = chiffre1d
                    Else
                        F1.chiffre1.Text = chiffre1d
                        F1.chiffre2.Text = chiffre2g
                    End If
                    F1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        F1.chiffre1.Text = chiffre2g
                        F1.chiffre2.Text = chiffre1d
                    Else
                        F1.chiffre1.Text = chiffre1d
                        F1.chiffre2.Text = chiffre2g
                    End If
                    F1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        F1.chiffre1.Text = chiffre2g
                        F1.chiffre2.Text = chiffre1d
                    Else
                        F1.chiffre1.Text = chiffre1d
                        F1.chiffre2.Text = chiffre2g
                    End If
                    F1.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        F1.chiffre3.Text = chiffre3d
                        F1.chiffre4.Text = chiffre1g
                        F1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            F1.chiffre3.Text = chiffre3d
                            F1.chiffre4.Text = chiffre1g
                        Else
                            F1.chiffre3.Text = chiffre1g
                            F1.chiffre4.Text = chiffre3d
                        End If
                        F1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            F1.chiffre3.Text = chiffre3d
                            F1.chiffre4.Text = chiffre1g
                        Else
                            F1.chiffre3.Text = chiffre1g
                            F1.chiffre4.Text = chiffre3d
                        End If
                        F1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            F1.chiffre3.Text = chiffre3d
                            F1.chiffre4.Text = chiffre1g
                        Else
                            F1.chiffre3.Text = chiffre1g
                            F1.chiffre4.Text = chiffre3d
                        End If
                        F1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        F1.chiffre5.Text = chiffre4h
                        F1.chiffre6.Text = chiffre1b
                        F1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            F1.chiffre5.Text = chiffre4h
                            F1.chiffre6.Text = chiffre1b
                        Else
                            F1.chiffre5.Text = chiffre1b
                            F1.chiffre6.Text = chiffre4h
                        End If
                        F1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            F1.chiffre5.Text = chiffre4h
                            F1.chiffre6.Text = chiffre1b
                        Else
                            F1.chiffre5.Text = chiffre1b
                            F1.chiffre6.Text = chiffre4h
                        End If
                        F1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            F1.chiffre5.Text = chiffre4h
                            F1.chiffre6.Text = chiffre1b
                        Else
                            F1.chiffre5.Text = chiffre1b
                            F1.chiffre6.Text = chiffre4h
                        End If
                        F1.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    F1.chiffre3.Text = "/"
                    F1.chiffre4.Text = "/"
                    F1.resultat2.Text = "/"
                    F1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    F1.chiffre5.Text = "/"
                    F1.chiffre6.Text = "/"
                    F1.resultat3.Text = "/"
                    F1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    F1.total.Text = "/"
                    F1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    F1.m1.Text = nombrechiffre & " x"
                    F1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        F1.m3.Text = nombrechiffre & " x"
                        F1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        F1.m5.Text = nombrechiffre & " x"
                        F1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The attempt from below runs only when neither side attempt found an anchor, and the
        ' anchor's h colour must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            'Création du triangle en-dessous si trg1<>1 et trg2 = 0

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The target is one row of 53 pixels above the placed piece, so
                                ' the test measures Top minus (ctrl.Top minus 53). With ctrl.Top
                                ' 300 and a drop at Top 250, the value is 250 - 300 + 53 = 3,
                                ' which is inside ±10. The piece is then set to Top 247 at the
                                ' same Left.
                                If triangle59_3.Top - ctrl.Top + 53 <= 10 And triangle59_3.Top - ctrl.Top + 53 >= -10 And triangle59_3.Left - ctrl.Left <= 10 And triangle59_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh
                                        triangle59_3.Top = ctrl.Top - 53 'On obtient la case en - dessous dans laquelle l'opération continuera
                                        triangle59_3.Left = ctrl.Left
                                        triangle59_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            If trg3 = 1 Then
                'Pour tous les 61 nombres de la ligne du alvatra, la couleur du triangle supérieur doit être vérifiée
                For c = 1 To 61 'Ouverture de la boucle 'c' à la longueur de ligne du alvatra c'est à dire 61
                    For d = 2 To 6 Step 2 'Ouverture de la boucle 'd' pour chaque stade de la case 2 --> 4 --> 6 par pas de 2 puisqu'il y a trois stades
                        triangle2 = "triangle" & c & "_" & d 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                        For Each ctrl2 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                            If ctrl2.Name = triangle2 Then 'Si les deux noms correspondent
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'On cherche la couleur à droite du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1
                                    couleur_triangle()

                                    ' After a snap from below, both sides are checked. The first
                                    ' check looks for a piece 30 pixels to the left through its d
                                    ' colour, the second for a piece 30 pixels to the right
                                    ' through its g colour. Both checks set trd3.
                                    If triangle59_3.Left - 30 = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'IL CONVIENT DONC QUE LES 13 TRIANGLES SUPERIEURS SOIENT VERIFIES CAR IL SE PEUT QUE LE PREMIER 
                                            'jusqu'à ce niveau corresponde à un chiffre non concerné par le partage.
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            'Fin du test du triangle à droite du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1

            If trg3 = 1 Then
                'Pour tous les 61 nombres de la ligne du alvatra, la couleur du triangle supérieur doit être vérifiée
                For f = 1 To 61 'Ouverture de la boucle 'f' à la longueur de ligne du alvatra c'est à dire 61
                    For g = 2 To 6 Step 2 'Ouverture de la boucle 'g' pour chaque stade de la case 2 --> 4 --> 6 par pas de 2 puisqu'il y a trois stades
                        triangle3 = "triangle" & f & "_" & g 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                        For Each ctrl3 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                            If ctrl3.Name = triangle3 Then 'Si les deux noms correspondent
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'On cherche la couleur à gauche du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1
                                    couleur_triangle()

                                    If triangle59_3.Left + 30 = ctrl3.Left And triangle59_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            'IL CONVIENT DONC QUE LES 13 TRIANGLES SUPERIEURS SOIENT VERIFIES CAR IL SE PEUT QUE LE PREMIER 
                                            'jusqu'à ce niveau corresponde à un chiffre non concerné par le partage.
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            'Fin du test du triangle à gauche du triangle supérieur du triangle placé à la ligne 1 et à la colonne 1


            'On teste maintenant si un triangle se trouve déjà à l'emplacement. Si c'est le cas, le triangle en cours n'est plus déplaçable ! 
            For h = 1 To 61 'Ouverture de la boucle 'h' à la longueur de ligne du alvatra c'est à dire 61
                For i = 1 To 5 Step 2 'Ouverture de la boucle 'i' pour chaque stade de la ligne 1 --> 3 --> 5 par pas de 2
                    triangle4 = "triangle" & h & "_" & i 'Ici on construit le nom du triangle qui sera comparer au nom de chaque controle trouvé sur la page jeua
                    For Each ctrl4 In Panel1.Controls 'Ouverture de la boucle d'étude de chaque controle de la page jeua
                        If ctrl4.Name = triangle4 Then 'Si les deux noms correspondent
                            If ctrl4.Enabled = False Then
                                If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                    'On suppose que la valeur à additionner est déjà dans la case. Ple triangle59_3 ne peut par conséquent bénéficier que d'un seul
                                    'triangle pour avoir le droit de la lâcher au dessus de lui. Il y aura autant d'enabled=true que de triangle posé
                                    'ceci est valable pour tous les calculs.
                                    triangle59_3.Enabled = True

                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    triangle59_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            'Fin du test pour savoir si le triangle cliquet peut être posé à l'emplacement désiré

            If trg3 = 1 Then
                Dim F1 As calculseul = New calculseul
                F1.Show()

                If operation = 1 Then
                    ' Row one pairs the anchor's h value with this piece's bottom value 3.
                    F1.chiffre1.Text = chiffre2h
                    F1.chiffre2.Text = chiffre1b
                    F1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        F1.chiffre1.Text = chiffre2h
                        F1.chiffre2.Text = chiffre1b
                    Else
                        F1.chiffre1.Text = chiffre1b
                        F1.chiffre2.Text = chiffre2h

                    End If
                    F1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        F1.chiffre1.Text = chiffre2h
                        F1.chiffre2.Text = chiffre1b
                    Else
                        F1.chiffre1.Text = chiffre1b
                        F1.chiffre2.Text = chiffre2h
                    End If
                    F1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        F1.chiffre1.Text = chiffre2h
                        F1.chiffre2.Text = chiffre1b
                    Else
                        F1.chiffre1.Text = chiffre1b
                        F1.chiffre2.Text = chiffre2h
                    End If
                    F1.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        F1.chiffre3.Text = chiffre3d
                        F1.chiffre4.Text = chiffre1g
                        F1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            F1.chiffre3.Text = chiffre3d
                            F1.chiffre4.Text = chiffre1g
                        Else
                            F1.chiffre3.Text = chiffre1g
                            F1.chiffre4.Text = chiffre3d
                        End If
                        F1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            F1.chiffre3.Text = chiffre3d
                            F1.chiffre4.Text = chiffre1g
                        Else
                            F1.chiffre3.Text = chiffre1g
                            F1.chiffre4.Text = chiffre3d
                        End If
                        F1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            F1.chiffre3.Text = chiffre3d
                            F1.chiffre4.Text = chiffre1g
                        Else
                            F1.chiffre3.Text = chiffre1g
                            F1.chiffre4.Text = chiffre3d
                        End If
                        F1.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        F1.chiffre5.Text = chiffre4h
                        F1.chiffre6.Text = chiffre1b
                        F1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            F1.chiffre5.Text = chiffre4h
                            F1.chiffre6.Text = chiffre1b
                        Else
                            F1.chiffre5.Text = chiffre1b
                            F1.chiffre6.Text = chiffre4h

                        End If
                        F1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            F1.chiffre5.Text = chiffre4h
                            F1.chiffre6.Text = chiffre1b
                        Else
                            F1.chiffre5.Text = chiffre1b
                            F1.chiffre6.Text = chiffre4h
                        End If
                        F1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            F1.chiffre5.Text = chiffre4h
                            F1.chiffre6.Text = chiffre1b
                        Else
                            F1.chiffre5.Text = chiffre1b
                            F1.chiffre6.Text = chiffre4h
                        End If
                        F1.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    F1.chiffre3.Text = "/"
                    F1.chiffre4.Text = "/"
                    F1.resultat2.Text = "/"
                    F1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    F1.chiffre5.Text = "/"
                    F1.chiffre6.Text = "/"
                    F1.resultat3.Text = "/"
                    F1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    F1.total.Text = "/"
                    F1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    F1.m1.Text = nombrechiffre & " x"
                    F1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        F1.m3.Text = nombrechiffre & " x"
                        F1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        F1.m5.Text = nombrechiffre & " x"
                        F1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' A placement counts once, however many neighbours matched. Every rejection above leaves
        ' the method before this point, so only accepted drops are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' None of the three attempts found an anchor, so the piece goes back to triangle59_2's
        ' position. Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_3.Top = triangle59_2.Top
            triangle59_3.Left = triangle59_2.Left
        End If
    End Sub
End Class
