Imports System.Drawing.Color
Imports System.Math
Imports Microsoft.VisualBasic.CallType
Imports System.Media

Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Handles the drop of triangle56_1. It tries three ways to fit the piece against a placed
    ''' piece, in this order: with the placed piece on its left, then on its right, then below it. A
    ''' later way is tried only when the earlier ones found nothing, so one drop opens at most one
    ''' calculation window and adds at most one to the counter.
    ''' </summary>
    Private Sub triangle56_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_1.MouseUpEvent

        ' Right button: hides this piece and shows triangle56_2 in its place. The handler leaves
        ' here, so the fitting checks below do not run for triangle56_1.
        If e.button = 2 Then 'forcer à deplacer le triangle
            triangle56_1.Visible = False
            triangle56_2.Visible = True
            triangle56_2.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then _mouseDown = False

        Dim calcul, calcul2, calcul3 As calculseul
        ' These flags are not local to this handler and would keep the values of the previous
        ' drop. They must be cleared before any search, because they decide which window opens,
        ' which rows are filled and whether the counter goes up.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        'créer les tri dans la position initial en haut ou en bas pour pouvoir faire tous les recherches et cliquer dessus pour effectuer l'operation
        '1er tri
        chiffre1g = 3
        ' Together with chiffre1g above, these are the numbers on this piece's left (3), right (4)
        ' and bottom (2) edges. Each one is paired with the number on the touching edge of a
        ' neighbour.
        chiffre1d = 4
        chiffre1b = 2

        ' Builds names such as "triangle12_4". Only the even second parts 2, 4 and 6 are scanned
        ' here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité

                triangle = "triangle" & a & "_" & b
                ' Controls are found by comparing names, so a piece whose name does not follow the
                ' "triangleN_M" pattern is never taken as a neighbour.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8 letters of "triangle". A length of
                            ' 12 just runs to the end of the string, so "triangle12_4" gives
                            ' "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, so couleur1 must be set
                            ' before it.
                            couleur_triangle()

                            'on cherche celui qui peut être emboité dans notre triangle en mouvement
                            If triangle56_1.Top - ctrl.Top <= 10 And triangle56_1.Top - ctrl.Top >= -10 And
                                 (triangle56_1.Left - (ctrl.Left + 30) <= 10 And triangle56_1.Left - (ctrl.Left + 30) >= -10) Then

                                ' The right edge of the piece on the left is accepted with any
                                ' colour from 1 to 4. Any other value sends this piece home.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle ici on cherche le droit soit le n° 4
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snaps the piece exactly one slot (30 px) right of the
                                    ' anchor. For example, a drop at Left 135 next to an anchor at
                                    ' Left 100 is within the ±10 window (135 - 130 = 5) and
                                    ' becomes 130. The later stages compare exact offsets, so this
                                    ' snap must come first.
                                    triangle56_1.Top = ctrl.Top
                                    triangle56_1.Left = ctrl.Left + 30

                                    ' Enabled = False marks a piece as placed. Every search in
                                    ' this handler only considers disabled pieces, so from here on
                                    ' this piece counts as a placed one.
                                    triangle56_1.Enabled = False

                                    ' The scan is not stopped after a match. Every remaining
                                    ' candidate is still tested against the snapped position.
                                    trg1 = 1
                                Else
                                    'remet le triangle a son emplacement initial ce triangle et reinitialise la boucle avec un autre triangle comme il n'a pas la meme couleur de fond
                                    triangle56_1.Top = triangle56_2.Top
                                    triangle56_1.Left = triangle56_2.Left

                                    ' Leaving here skips the window and the counter. Enabled was
                                    ' not changed yet in this branch, so it needs no restoring.
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next b
        Next a

        ' Looks for a placed piece exactly one slot to the right (Left + 30, same Top). Exact
        ' equality works only because the piece was snapped above.
        If trg1 = 1 Then '2 eme etape, boucler sur les triangles
            '2eme tri


            For c = 1 To 61
                For d = 2 To 6 Step 2

                    'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                'on cherche celui qui peut être emboité dans notre triangle en mouvement
                                If triangle56_1.Left + 30 = ctrl2.Left And triangle56_1.Top = ctrl2.Top Then

                                    ' The neighbour's left edge must have colour 3 or 4 to fit.
                                    If couleur = 3 Or couleur = 4 Then
                                        'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle ici on cherche le gauche soit le n° 3
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle56_1.Top = triangle56_2.Top
                                        triangle56_1.Left = triangle56_2.Left
                                        ' Stage one disabled the piece, so it must be enabled
                                        ' again here or it could not be dragged after being sent
                                        ' home.
                                        triangle56_1.Enabled = True
                                        'remet le triangle a son emplacement initial ce triangle et reinitialise la boucle avec un autre triangle comme il n'a pas la meme couleur de fond
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next d

            Next c


        End If

        ' Looks for a placed piece exactly one row below (Top + 53, same Left).
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                'on cherche celui qui peut être emboité dans notre triangle en mouvement
                                If triangle56_1.Top + 53 = ctrl3.Top And triangle56_1.Left = ctrl3.Left Then

                                    ' The top edge of the piece below must have colour 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle56_1.Top = triangle56_2.Top
                                        triangle56_1.Left = triangle56_2.Left

                                        ' Enabled is restored for the same reason as in the
                                        ' right-hand check.
                                        triangle56_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next g

            Next f

        End If


        ' Looks for a disabled piece with an odd second part (1, 3 or 5) at exactly this position.
        ' The name test keeps the piece from matching itself, since "triangle56_1" is in this
        ' range.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                        If ctrl4.Enabled = False Then

                            'on cherche si sous notre triangle il y as un reste pour pouvoir le deplacé et libéré le premier socle pour permettre a un autre triangle de se deplacer
                            If triangle56_1.Top = ctrl4.Top And triangle56_1.Left = ctrl4.Left And ctrl4.Name <> "triangle56_1" Then
                                ' Returning here happens before the window opens and before the
                                ' counter, so a drop onto an occupied slot is not counted.
                                triangle56_1.Enabled = True
                                triangle56_1.Top = triangle56_2.Top
                                triangle56_1.Left = triangle56_2.Left
                                triangle56_1.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next i

        Next h

        ' Row 1 is always filled when a left-hand anchor was found. Rows 2 and 3 depend on trd1
        ' and trh1.
        If trg1 = 1 Then

            calcul = New calculseul
            calcul.Show()

            ' operation 1 = "+", 2 = "-", 3 = "x", 4 = ":". Any other value leaves row 1 unset.
            If operation = 1 Then 'et que l'operation doit etre un + alors 
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" and ":" the larger number goes first, so 4 and 3 give 4 - 3 and not 3 -
                ' 4. When both are equal the else branch is used, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Reseeds from the system timer before each draw.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2, each about
                ' half the time. Only the display order of the product changes.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the left edge of the right-hand neighbour with this piece's right edge.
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

            ' Row 3 pairs the top edge of the piece below with this piece's bottom edge.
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

            ' Rows without a neighbour show "/" and their answer box is disabled, so only real
            ' pairs can be answered.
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

            ' With only row 1 filled there is nothing to add up, so the total box is disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown number gets the prefix nombrechiffre & " x".
            ' The prefix is set only on the rows that are filled.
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

        'TRI DU GAUCHE
        If trg1 = 0 Then


            ' Runs only when no left-hand anchor was found. Here the anchor is the placed piece to
            ' the right of the drop point (Left within ±10 of ctrl.Left - 30).
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's left edge touches this piece's right edge, hence
                                ' the "g" suffix.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                'on cherche celui qui peut être emboité dans notre triangle en mouvement
                                If triangle56_1.Top - ctrl.Top <= 10 And triangle56_1.Top - ctrl.Top >= -10 And
                                 (triangle56_1.Left - (ctrl.Left - 30) <= 10 And triangle56_1.Left - (ctrl.Left - 30) >= -10) Then

                                    ' As for any left edge, only colours 3 or 4 fit.
                                    If couleur = 3 Or couleur = 4 Then
                                        'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle ici on cherche le gauche soit le n° 3
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_1.Top = ctrl.Top
                                        ' Snaps one slot left of the anchor. For example, an
                                        ' anchor at Left 200 puts the piece at 170.
                                        triangle56_1.Left = ctrl.Left - 30

                                        triangle56_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path within this handler.
                                        gauche = 1
                                    Else
                                        'remet le triangle a son emplacement initial ce triangle et reinitialise la boucle avec un autre triangle comme il n'a pas la meme couleur de fond
                                        triangle56_1.Top = triangle56_2.Top
                                        triangle56_1.Left = triangle56_2.Left

                                        ' The piece was not disabled yet, so only its position is
                                        ' restored.
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next b
            Next a
            ' With the anchor on the right, the second neighbour is looked for one slot to the
            ' left (Left - 30).
            If trg2 = 1 Then '2 eme etape, boucler sur les triangles
                '2eme tri


                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'on cherche celui qui peut être emboité dans notre triangle en mouvement
                                    If triangle56_1.Left - 30 = ctrl2.Left And triangle56_1.Top = ctrl2.Top Then

                                        ' A right edge is accepted with any colour from 1 to 4, as
                                        ' in the first block.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle ici on cherche le droit soit le n° 4
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_1.Top = triangle56_2.Top
                                            triangle56_1.Left = triangle56_2.Left
                                            ' Stage one of this block disabled the piece, so
                                            ' Enabled is restored before returning.
                                            triangle56_1.Enabled = True
                                            'remet le triangle a son emplacement initial ce triangle et reinitialise la boucle avec un autre triangle comme il n'a pas la meme couleur de fond
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next d

                Next c


            End If
            ' Same check below (Top + 53) as in the first block. It also writes chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    'on cherche celui qui peut être emboité dans notre triangle en mouvement
                                    If triangle56_1.Top + 53 = ctrl3.Top And triangle56_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle56_1.Top = triangle56_2.Top
                                            triangle56_1.Left = triangle56_2.Left

                                            ' Restores Enabled, which stage one of this block set
                                            ' to False.
                                            triangle56_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next g

                Next f

            End If


            ' Same overlap check as in the first block. It runs even when no anchor was found.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                            If ctrl4.Enabled = False Then

                                'on cherche si sous notre triangle il y as un reste pour pouvoir le deplacé et libéré le premier socle pour permettre a un autre triangle de se deplacer
                                If triangle56_1.Top = ctrl4.Top And triangle56_1.Left = ctrl4.Left And ctrl4.Name <> "triangle56_1" Then
                                    ' Returning here skips the window and the counter.
                                    triangle56_1.Enabled = True
                                    triangle56_1.Top = triangle56_2.Top
                                    triangle56_1.Left = triangle56_2.Left
                                    triangle56_1.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next i

            Next h

            ' Window for a right-hand anchor. Its pairs are mirrored from the first block.
            If trg2 = 1 Then

                calcul2 = New calculseul

                calcul2.Show()

                If operation = 1 Then 'et que l'operation doit etre un + alors 
                    ' The anchor's left edge meets this piece's right edge (chiffre1d).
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


                ' Row 2 pairs the left-hand neighbour's right edge with this piece's left edge.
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

                ' Unused rows are shown as "/" and disabled, as in the first window.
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


        'TRI DU HAUT
        If trg1 = 0 And trg2 = 0 Then


            ' Runs only when neither side gave an anchor. Here the anchor is the placed piece
            ' below the drop point.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's top edge touches this piece's bottom edge, hence
                                ' "h".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                'on cherche celui qui peut être emboité dans notre triangle en mouvement
                                If triangle56_1.Top - ctrl.Top + 53 <= 10 And triangle56_1.Top - ctrl.Top + 53 >= -10 And
                                 triangle56_1.Left - ctrl.Left <= 10 And triangle56_1.Left - ctrl.Left >= -10 Then

                                    ' As for any top edge, only colours 2 or 4 fit.
                                    If couleur = 2 Or couleur = 4 Then
                                        'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snaps one row above the anchor. For example, with the
                                        ' anchor at Top 300, a drop at Top 250 passes the test
                                        ' (250 - 300 + 53 = 3) and is moved to 247.
                                        triangle56_1.Top = ctrl.Top - 53
                                        triangle56_1.Left = ctrl.Left

                                        ' From here the piece counts as placed for all later
                                        ' checks.
                                        triangle56_1.Enabled = False

                                        trg3 = 1
                                    Else
                                        'remet le triangle a son emplacement initial ce triangle et reinitialise la boucle avec un autre triangle comme il n'a pas la meme couleur de fond
                                        triangle56_1.Top = triangle56_2.Top
                                        triangle56_1.Left = triangle56_2.Left

                                        ' The piece was not disabled yet, so only its position is
                                        ' restored.
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next b
            Next a
            ' Looks for a placed piece one slot to the left of the snapped position.
            If trg3 = 1 Then '2 eme etape, boucler sur les triangles
                '2eme tri

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    'on cherche celui qui peut être emboité dans notre triangle en mouvement
                                    If triangle56_1.Left - 30 = ctrl2.Left And triangle56_1.Top = ctrl2.Top Then

                                        ' Any colour from 1 to 4 is accepted on that right edge.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle ici on cherche le droit soit le n° 4
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_1.Top = triangle56_2.Top
                                            triangle56_1.Left = triangle56_2.Left
                                            ' Enabled is restored because stage one of this block
                                            ' disabled the piece.
                                            triangle56_1.Enabled = True
                                            'remet le triangle a son emplacement initial ce triangle et reinitialise la boucle avec un autre triangle comme il n'a pas la meme couleur de fond
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next d

                Next c


            End If


            ' Looks for a placed piece one slot to the right. Its left edge must have colour 3 or
            ' 4.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    'on cherche celui qui peut être emboité dans notre triangle en mouvement
                                    If triangle56_1.Left + 30 = ctrl3.Left And triangle56_1.Top = ctrl3.Top Then

                                        ' On a match this sets trd3, the same flag as the
                                        ' left-hand check above.
                                        If couleur = 3 Or couleur = 4 Then
                                            'on enregistre le triangle qu'on vient de trouver grace à son chiffre sur le triangle ici on cherche le gauche soit le n° 3
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle56_1.Top = triangle56_2.Top
                                            triangle56_1.Left = triangle56_2.Left

                                            ' Restores Enabled, which stage one of this block set
                                            ' to False.
                                            triangle56_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next g

                Next f

            End If


            ' Same overlap check as in the other blocks, run before the window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    'effectue la meme opération avec les autres triangles en haut pour trouver celui qui peut être emboité
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'ce bloque est pour trouver les tri à emboité donc avant tout il faut qu'ils soit ni en mouvement ni qui a été libéré, qui sont toujours en haut
                            If ctrl4.Enabled = False Then

                                'on cherche si sous notre triangle il y as un reste pour pouvoir le deplacé et libéré le premier socle pour permettre a un autre triangle de se deplacer
                                If triangle56_1.Top = ctrl4.Top And triangle56_1.Left = ctrl4.Left And ctrl4.Name <> "triangle56_1" Then
                                    ' Returning here skips the window and the counter.
                                    triangle56_1.Enabled = True
                                    triangle56_1.Top = triangle56_2.Top
                                    triangle56_1.Left = triangle56_2.Left
                                    triangle56_1.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next i

            Next h

            ' Window for an anchor below. Row 1 pairs the anchor's top edge with this piece's
            ' bottom edge.
            If trg3 = 1 Then

                calcul3 = New calculseul

                calcul3.Show()

                If operation = 1 Then 'et que l'operation doit etre un + alors 
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For "-" the larger number goes first, as in the other windows.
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
                ' Row 2 uses chiffre3d, the right edge of the left-hand neighbour.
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

                ' Unused rows are shown as "/" and disabled, as in the other windows.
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

                ' The multiple prefix is set only on the rows that are filled.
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


        ' At most one of trg1, trg2 and trg3 can be 1, so each fitted drop adds exactly one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was found in any direction, so the piece goes back to triangle56_2's position
        ' and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_1.Top = triangle56_2.Top
            triangle56_1.Left = triangle56_2.Left
        End If


    End Sub

End Class
