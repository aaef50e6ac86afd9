' Handles the release of the draggable piece triangle16_1 on Panel1: a right click swaps it for
' triangle16_2, and any other release tries to fit it against fixed triangles that are already
' placed. Three placements are tried in order, each only if the ones before found no anchor: to
' the right of a triangle, to the left of one, and above one. After a snap, the neighbours on the
' remaining sides are checked for colour through couleur_triangle, and their numbers are read
' through chiffrage. A colour mismatch, or an overlap with a fixed triangle, sends the piece back
' to triangle16_2's position and ends the handler. An accepted drop opens a calculseul window
' whose rows pair each neighbour's number with piece 16's own numbers using the operator chosen by
' operation, then increments the placement counter. All state passes through form-level fields, so
' each helper must be called right after the field it reads has been set.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle16_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_1.MouseUpEvent
        ' Button 2 is the right button: the piece is hidden and triangle16_2 is shown on top in
        ' its place. The placement checks below do not run.
        If e.button = 2 Then
            triangle16_1.Visible = False
            triangle16_2.Visible = True
            triangle16_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button that is not the right one still
        ' falls through to the placement tests below and leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False
        'la pièce 16 va repartir suivant les chemins aléatoires
        'D'abbord à gauche, si on arrive à la placer à gauche, on essaie à droite
        'Puis essayon en haut.

        'retour à la position de départ des réponses (3 calculs)
        trg1 = 0
        ' These nine flags are form-level and persist between drops, so they are zeroed before
        ' every attempt. Otherwise a flag left at 1 by an earlier drop would skip a scenario or
        ' fill a row of the window with stale numbers. trg, trd and trh record the main match, the
        ' side check and the vertical check of scenarios 1, 2 and 3.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are piece 16's own numbers, one per face. chiffre1g is paired with a value read
        ' from a neighbour's d face, chiffre1d with a g face and chiffre1b with an h face when the
        ' operations are written out.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 5
        ' Scenario 1 looks for a fixed triangle whose right side the piece was dropped against. It
        ' tries columns 1 to 61 and the even row suffixes 2, 4 and 6, which builds 183 names, and
        ' it looks up each name by scanning the whole Panel1.Controls collection.
        For a = 1 To 61 Step 1 '61 colonnes
            '1)on vérifie d'abord à gauche
            '(UN CALCUL A GAUCHE  voir poer droite et haut *************************

            For b = 2 To 6 Step 2 '3 candidats
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls '10 tour
                    If ctrl.Name = triangle Then
                        ' Only triangles that are already fixed (Enabled False) and lie above
                        ' socle1.Top minus triangle1_1's height are candidates, so pieces in the
                        ' bottom band never serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle": for
                            ' "triangle12_4" it yields "12_4", which gives couleur1 = "coul12_4d".
                            ' couleur_triangle runs next, and the test below reads couleur, so
                            ' couleur1 has to be set first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            'on vérifie si la pièce le jeux MARCHE APRES LA GROSSE BOUCLE JEUX
                            If Math.Abs(triangle16_1.Top - ctrl.Top) <= 10 And
                           Math.Abs(triangle16_1.Left - (ctrl.Left + 30)) <= 10 Then
                                ' This branch is reached when the piece lies within 10 pixels of
                                ' ctrl.Top and of ctrl.Left + 30. For example, an anchor at Top
                                ' 105, Left 200 and a piece at 112, 238 give differences of 7 and
                                ' 8, so the piece matches. The fit is accepted only if the
                                ' anchor's d face reports colour 2 or 4.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads chiffre, and its result is taken from
                                    ' chiffred on the next line, so the call must sit between
                                    ' these two assignments.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is snapped exactly onto the computed spot, which
                                    ' is (105, 230) in the example. The later neighbour tests use
                                    ' exact equality, so they depend on this snap. Disabling the
                                    ' piece marks it as fixed, like the other placed triangles.
                                    triangle16_1.Top = ctrl.Top
                                    triangle16_1.Left = ctrl.Left + 30
                                    triangle16_1.Enabled = False
                                    ' trg1 = 1 enables the side check, the vertical check, the
                                    ' window and the counter, and it also stops scenarios 2 and 3
                                    ' from running.
                                    trg1 = 1
                                Else

                                    ' A wrong colour sends the piece back to triangle16_2's
                                    ' position and ends the handler, so no window opens and the
                                    ' counter is not increased.
                                    triangle16_1.Top = triangle16_2.Top
                                    triangle16_1.Left = triangle16_2.Left
                                    Exit Sub
                                End If
                                '2)Ensuite, à droite.

                                '(12) Calcul tout à droite ********************************
                            End If
                        End If

                    End If
                Next
            Next

        Next
        '(UN CALCUL A DROITE ********************
        If trg1 = 1 Then
            ' The side check runs only after a snap. It looks for a fixed triangle exactly 30
            ' pixels to the right of the piece at the same Top, tested on its g face. A missing
            ' neighbour is not a failure; trd1 simply stays 0.
            For c = 1 To 61 Step 1 '61 colonnes
                For d = 2 To 6 Step 2 '3 candidats
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls '10 tour
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If triangle16_1.Left + 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top _
                            Then

                                    ' The g face must be colour 3 or 4. The neighbour's number
                                    ' then goes to chiffre3g for the second row of the window.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1 'CA DROITE FONCTIONNE BIEN


                                    Else
                                        'on laisse la carte à sa place ne rien légender

                                        triangle16_1.Top = triangle16_2.Top
                                        ' Together with the Top reset above, a mismatch undoes the
                                        ' snap: the piece returns to triangle16_2's spot and is
                                        ' re-enabled, because the snap had disabled it.
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True

                                        Exit Sub
                                    End If

                                    '   'on vérifie le jeux marche + on légende  à tout droite ***********************
                                    '3)Ensuite, le haut

                                End If
                            End If

                        End If
                    Next
                Next

            Next

        End If

        'les +++++++++++++ écrirent les opérations
        If trg1 = 1 Then
            ' The vertical check looks for a fixed triangle whose Top is exactly 53 greater than
            ' the piece's, at the same Left, tested on its h face. Colour 1 or 4 fills chiffre4h
            ' and sets trh1, which enables the third row.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                'identifier la couleur du triangle ou est la piece 16
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle16_1.Top + 53 = ctrl3.Top And triangle16_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' ON NE VAS PAS REMPLIR LA SOLUTION UNE DEUXIEME FOIS
                                        chiffre4h = chiffreh
                                        trh1 = 1 ' CA HAUT FONCTIONNE BIEN
                                    Else
                                        'on laisse la carte à sa place ne rien légender  CA ATTEND LA FIN POUR L'INITIALISATION
                                        triangle16_1.Top = triangle16_2.Top 'DE LA 16
                                        ' This is the same rollback as in the side check, so a
                                        ' mismatch below the piece also cancels the whole drop.
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' ICI ON TEST TOUS LES TRIANGLES, une piece s'est elle déplacée ?
        '61 colonnes
        For h = 1 To 61 Step 1
            ' The overlap scan runs whatever the outcome above. It checks rows 1, 3 and 5 (the odd
            ' suffixes) of all 61 columns for a fixed triangle at exactly the piece's position.
            ' The name test excludes the piece itself: "triangle16_1" is disabled after a snap, so
            ' at h = 16, i = 1 it would always match and every drop would be rejected.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls  '10 tour
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                ' On an overlap the piece returns to triangle16_2's spot and is
                                ' re-enabled. Exiting here also skips the counter, so an
                                ' overlapping drop counts as no placement.
                                triangle16_1.Enabled = True
                                triangle16_1.Top = triangle16_2.Top 'DE LA 16
                                triangle16_1.Left = triangle16_2.Left
                                triangle16_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul window opens for each accepted drop and is filled after Show. Row 1
            ' pairs the anchor's number chiffre2d with chiffre1g.
            Dim oppsingle2 As New calculseul()
            oppsingle2.Show()


            ' operation selects +, -, x or : for values 1 to 4. Any other value leaves the row's
            ' operands and sign as the form set them.
            If operation = 1 Then
                oppsingle2.chiffre1.Text = chiffre2d
                oppsingle2.chiffre2.Text = chiffre1g
                oppsingle2.signe1.Text = "+"

            ElseIf operation = 2 Then 'Soustraction

                ' For subtraction the larger number is shown first, so the difference is never
                ' negative. chiffre2d = 3 with chiffre1g = 2 shows "3 - 2", and chiffre2d = 1
                ' shows "2 - 1". Equal values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    oppsingle2.chiffre1.Text = chiffre2d
                    oppsingle2.chiffre2.Text = chiffre1g

                Else
                    oppsingle2.chiffre1.Text = chiffre1g
                    oppsingle2.chiffre2.Text = chiffre2d

                End If
                oppsingle2.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd
                ' = 0.73 gives Int(2.46) = 2, which shows the constant first. For a product only
                ' the display order changes.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    oppsingle2.chiffre1.Text = chiffre2d
                    oppsingle2.chiffre2.Text = chiffre1g
                Else
                    oppsingle2.chiffre1.Text = chiffre1g
                    oppsingle2.chiffre2.Text = chiffre2d
                End If

                oppsingle2.signe1.Text = "x"
            ElseIf operation = 4 Then 'division


                ' Division also puts the larger number first, so the dividend is never smaller
                ' than the divisor. Whether the quotient is whole is not checked here.
                If chiffre2d > chiffre1g Then
                    oppsingle2.chiffre1.Text = chiffre2d
                    oppsingle2.chiffre2.Text = chiffre1g

                Else
                    oppsingle2.chiffre1.Text = chiffre1g
                    oppsingle2.chiffre2.Text = chiffre2d

                End If
                oppsingle2.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the side check matched. It pairs chiffre3g with chiffre1d
            ' under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    oppsingle2.chiffre3.Text = chiffre3g
                    oppsingle2.chiffre4.Text = chiffre1d
                    oppsingle2.signe2.Text = "+"

                ElseIf operation = 2 Then 'Soustraction

                    If chiffre3g > chiffre1d Then
                        oppsingle2.chiffre3.Text = chiffre3g
                        oppsingle2.chiffre4.Text = chiffre1d

                    Else
                        oppsingle2.chiffre3.Text = chiffre1d
                        oppsingle2.chiffre4.Text = chiffre3g

                    End If
                    oppsingle2.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        oppsingle2.chiffre3.Text = chiffre3g
                        oppsingle2.chiffre4.Text = chiffre1d
                    Else
                        oppsingle2.chiffre3.Text = chiffre1d
                        oppsingle2.chiffre4.Text = chiffre3g
                    End If

                    oppsingle2.signe2.Text = "x"
                ElseIf operation = 4 Then 'division

                    If chiffre3g > chiffre1d Then
                        oppsingle2.chiffre3.Text = chiffre3g
                        oppsingle2.chiffre4.Text = chiffre1d

                    Else
                        oppsingle2.chiffre3.Text = chiffre1d
                        oppsingle2.chiffre4.Text = chiffre3g

                    End If
                    oppsingle2.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the number below the piece, chiffre4h, with chiffre1b, again following
            ' the same rules per operator.
            If trh1 = 1 Then
                If operation = 1 Then
                    oppsingle2.chiffre5.Text = chiffre4h
                    oppsingle2.chiffre6.Text = chiffre1b
                    oppsingle2.signe3.Text = "+"
                ElseIf operation = 2 Then 'Soustraction

                    If chiffre4h > chiffre1b Then
                        oppsingle2.chiffre5.Text = chiffre4h
                        oppsingle2.chiffre6.Text = chiffre1b

                    Else
                        oppsingle2.chiffre5.Text = chiffre1b
                        oppsingle2.chiffre6.Text = chiffre4h

                    End If
                    oppsingle2.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        oppsingle2.chiffre5.Text = chiffre4h
                        oppsingle2.chiffre6.Text = chiffre1b
                    Else
                        oppsingle2.chiffre5.Text = chiffre1b
                        oppsingle2.chiffre6.Text = chiffre4h
                    End If

                    oppsingle2.signe3.Text = "x"
                ElseIf operation = 4 Then 'division

                    If chiffre4h > chiffre1b Then
                        oppsingle2.chiffre5.Text = chiffre4h
                        oppsingle2.chiffre6.Text = chiffre1b

                    Else
                        oppsingle2.chiffre5.Text = chiffre1b
                        oppsingle2.chiffre6.Text = chiffre4h

                    End If
                    oppsingle2.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour shows "/" in both operands and in its result box, and the
            ' box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                oppsingle2.chiffre3.Text = "/"
                oppsingle2.chiffre4.Text = "/"
                oppsingle2.resultat2.Text = "/"
                oppsingle2.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                oppsingle2.chiffre5.Text = "/"
                oppsingle2.chiffre6.Text = "/"
                oppsingle2.resultat3.Text = "/"
                oppsingle2.resultat3.Enabled = False
            End If


            ' total is disabled only when both extra rows are absent, which leaves a single
            ' calculation to answer.
            If trd1 = 0 And trh1 = 0 Then
                oppsingle2.total.Text = "/"
                oppsingle2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of an active row is prefixed with
            ' nombrechiffre and " x"; for example, nombrechiffre = 3 shows "3 x". Labels of "/"
            ' rows are left unchanged.
            If chiffremultiple = 1 Then
                oppsingle2.m1.Text = nombrechiffre & " x"
                oppsingle2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    oppsingle2.m3.Text = nombrechiffre & " x"
                    oppsingle2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    oppsingle2.m5.Text = nombrechiffre & " x"
                    oppsingle2.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If

        'deuxiemenem opperation
        If trg1 = 0 Then 'the other calcul  suivantes

            ' Scenario 2 is tried only when scenario 1 found no anchor. The piece is sought
            ' against the left side of a fixed triangle, within 10 pixels of ctrl.Left - 30 and
            ' ctrl.Top, tested on the anchor's g face with colour 3 or 4.
            For a = 1 To 61 Step 1 '61 colonnes
                '1)on vérifie d'abord à gauche
                '(UN CALCUL A GAUCHE  voir poer droite et haut *************************

                For b = 2 To 6 Step 2 '3 candidats
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls '10 tour
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                'on vérifie si la pièce le jeux MARCHE APRES LA GROSSE BOUCLE JEUX
                                If Math.Abs(triangle16_1.Top - ctrl.Top) <= 10 And
                           Math.Abs(triangle16_1.Left - (ctrl.Left - 30)) <= 10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's number is kept in chiffre2g for row 1. The
                                        ' piece is then snapped to (ctrl.Top, ctrl.Left - 30) and
                                        ' disabled. gauche is set to 1 only in this scenario
                                        ' within this handler.
                                        chiffre2g = chiffreg

                                        triangle16_1.Top = ctrl.Top
                                        triangle16_1.Left = ctrl.Left - 30
                                        triangle16_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1 ' fait un erreure quand arreter child!!!
                                    Else

                                        ' A colour mismatch on the anchor returns the piece and
                                        ' exits before any snap, so Enabled needs no reset here.
                                        triangle16_1.Top = triangle16_2.Top
                                        triangle16_1.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                    '2)Ensuite, à droite.

                                    '(12) Calcul tout à droite ********************************
                                End If
                            End If

                        End If
                    Next
                Next

            Next
            '(UN CALCUL A DROITE ********************
            If trg2 = 1 Then
                ' The side check of scenario 2 looks for a fixed triangle exactly 30 pixels to the
                ' left of the snapped piece at the same Top. It is tested on the triangle's d face
                ' with colour 2 or 4, and its number becomes chiffre3d.
                For c = 1 To 61 Step 1 '61 colonnes
                    For d = 2 To 6 Step 2 '3 candidats
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls '10 tour
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle16_1.Left - 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top _
                            Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1 'CADROITEFONCTIONNEBIEN


                                        Else
                                            'on laisse la carte à sa place ne rien légender

                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True

                                            Exit Sub
                                        End If

                                        '   'on vérifie le jeux marche + on légende  à tout droite ***********************
                                        '3)Ensuite, le haut

                                    End If
                                End If

                            End If
                        Next
                    Next

                Next

            End If

            'les +++++++++++++ écrirent les opérations
            If trg2 = 1 Then
                ' This vertical check is the same as in scenario 1 and shares chiffre4h; only the
                ' flag, trh2, differs.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    'identifier la couleur du triangle ou est la piece 16
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle16_1.Top + 53 = ctrl3.Top And triangle16_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            ' ON NE VAS PAS REMPLIR LA SOLUTION UNE DEUXIEME FOIS
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            'on laisse la carte à sa place ne rien légender
                                            triangle16_1.Top = triangle16_2.Top 'DE LA 16
                                            triangle16_1.Left = triangle16_2.Left
                                            triangle16_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' ICI ON TEST TOUS LES TRIANGLES, une piece s'est elle déplacée ?
            '61 colonnes
            For h = 1 To 61 Step 1
                '3rangés visibles
                For i = 1 To 5 Step 2
                    ' The same overlap scan and self-exclusion as in scenario 1, now applied after
                    ' the left-side snap.
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls  '10 tour
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                    triangle16_1.Enabled = True
                                    triangle16_1.Top = triangle16_2.Top 'DE LA 16
                                    triangle16_1.Left = triangle16_2.Left
                                    triangle16_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg2 = 1 Then
                ' Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and
                ' row 3 pairs chiffre4h with chiffre1b. The sign, ordering and coin-flip rules
                ' match the first window.
                Dim oppsingle3 As New calculseul()
                oppsingle3.Show()

                If operation = 1 Then

                    oppsingle3.chiffre1.Text = chiffre2g
                    oppsingle3.chiffre2.Text = chiffre1d
                    oppsingle3.signe1.Text = "+"

                ElseIf operation = 2 Then 'Soustraction

                    If chiffre2g > chiffre1d Then
                        oppsingle3.chiffre1.Text = chiffre2g
                        oppsingle3.chiffre2.Text = chiffre1d

                    Else
                        oppsingle3.chiffre1.Text = chiffre1d
                        oppsingle3.chiffre2.Text = chiffre2g

                    End If
                    oppsingle3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        oppsingle3.chiffre1.Text = chiffre2g
                        oppsingle3.chiffre2.Text = chiffre1d
                    Else
                        oppsingle3.chiffre1.Text = chiffre1d
                        oppsingle3.chiffre2.Text = chiffre2g
                    End If

                    oppsingle3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        oppsingle3.chiffre1.Text = chiffre2g
                        oppsingle3.chiffre2.Text = chiffre1d

                    Else
                        oppsingle3.chiffre1.Text = chiffre1d
                        oppsingle3.chiffre2.Text = chiffre2g

                    End If
                    oppsingle3.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        oppsingle3.chiffre3.Text = chiffre3d
                        oppsingle3.chiffre4.Text = chiffre1g
                        oppsingle3.signe2.Text = "+"

                    ElseIf operation = 2 Then 'Soustraction

                        If chiffre3d > chiffre1g Then
                            oppsingle3.chiffre3.Text = chiffre3d
                            oppsingle3.chiffre4.Text = chiffre1g

                        Else
                            oppsingle3.chiffre3.Text = chiffre1g
                            oppsingle3.chiffre4.Text = chiffre3d

                        End If
                        oppsingle3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            oppsingle3.chiffre3.Text = chiffre3d
                            oppsingle3.chiffre4.Text = chiffre1g
                        Else
                            oppsingle3.chiffre3.Text = chiffre1g
                            oppsingle3.chiffre4.Text = chiffre3d
                        End If

                        oppsingle3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            oppsingle3.chiffre3.Text = chiffre3d
                            oppsingle3.chiffre4.Text = chiffre1g

                        Else
                            oppsingle3.chiffre3.Text = chiffre1g
                            oppsingle3.chiffre4.Text = chiffre3d

                        End If
                        oppsingle3.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        oppsingle3.chiffre5.Text = chiffre4h
                        oppsingle3.chiffre6.Text = chiffre1b
                        oppsingle3.signe3.Text = "+"

                    ElseIf operation = 2 Then 'Soustraction

                        If chiffre4h > chiffre1b Then
                            oppsingle3.chiffre5.Text = chiffre4h
                            oppsingle3.chiffre6.Text = chiffre1b

                        Else
                            oppsingle3.chiffre5.Text = chiffre1b
                            oppsingle3.chiffre6.Text = chiffre4h

                        End If
                        oppsingle3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            oppsingle3.chiffre5.Text = chiffre4h
                            oppsingle3.chiffre6.Text = chiffre1b
                        Else
                            oppsingle3.chiffre5.Text = chiffre1b
                            oppsingle3.chiffre6.Text = chiffre4h
                        End If

                        oppsingle3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            oppsingle3.chiffre5.Text = chiffre4h
                            oppsingle3.chiffre6.Text = chiffre1b

                        Else
                            oppsingle3.chiffre5.Text = chiffre1b
                            oppsingle3.chiffre6.Text = chiffre4h

                        End If
                        oppsingle3.signe3.Text = ":"

                    End If
                End If

                ' Missing rows show "/" and their result boxes are disabled, as in the first
                ' window.
                If trd2 = 0 Then

                    oppsingle3.chiffre3.Text = "/"
                    oppsingle3.chiffre4.Text = "/"
                    oppsingle3.resultat2.Text = "/"
                    oppsingle3.resultat2.Enabled = False
                End If


                If trh2 = 0 Then

                    oppsingle3.chiffre5.Text = "/"
                    oppsingle3.chiffre6.Text = "/"
                    oppsingle3.resultat3.Text = "/"
                    oppsingle3.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then

                    oppsingle3.total.Text = "/"
                    oppsingle3.total.Enabled = False
                End If

                ' The " x" prefixes again apply only to rows 1 and to rows whose flag is set.
                If chiffremultiple = 1 Then
                    oppsingle3.m1.Text = nombrechiffre & " x"
                    oppsingle3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        oppsingle3.m3.Text = nombrechiffre & " x"
                        oppsingle3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        oppsingle3.m5.Text = nombrechiffre & " x"
                        oppsingle3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

            'troi
            If trg1 = 0 And trg2 = 0 Then

                ' Scenario 3 runs when neither horizontal scenario matched, and looks for the
                ' piece above a fixed triangle. Abs(piece.Top - ctrl.Top + 53) is the distance to
                ' ctrl.Top - 53: with ctrl.Top = 300, a piece at Top 250 gives 3 and matches. Left
                ' must be within 10 of ctrl.Left.
                For a = 1 To 61 Step 1 '61 colonnes
                    '1)on vérifie d'abord à gauche
                    '(UN CALCUL A GAUCHE  voir poer droite et haut *************************

                    For b = 2 To 6 Step 2 '3 candidats
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls '10 tour
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                    couleur_triangle()

                                    'on vérifie si la pièce le jeux MARCHE APRES LA GROSSE BOUCLE JEUX
                                    If Math.Abs(triangle16_1.Top - ctrl.Top + 53) <= 10 And
                           Math.Abs(triangle16_1.Left - ctrl.Left) <= 10 Then
                                        ' Because the piece sits on the anchor, the anchor's h
                                        ' face is tested, and colour 1 or 4 is accepted.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                            chiffrage()
                                            chiffre2h = chiffreh

                                            ' The piece snaps 53 pixels above the anchor, at Top
                                            ' 247 in the example, with the same Left. The anchor's
                                            ' number is kept in chiffre2h for row 1.
                                            triangle16_1.Top = ctrl.Top - 53
                                            triangle16_1.Left = ctrl.Left
                                            triangle16_1.Enabled = False
                                            ' trg3 gates the two side checks, the window and the
                                            ' counter, as trg1 does in scenario 1.
                                            trg3 = 1
                                        Else
                                            'on laisse la carte à sa placene rien légender
                                            triangle16_1.Top = triangle16_2.Top
                                            triangle16_1.Left = triangle16_2.Left
                                            Exit Sub
                                        End If
                                        '2)Ensuite, à droite.

                                        '(12) Calcul tout à droite ********************************
                                    End If
                                End If

                            End If
                        Next
                    Next

                Next


                If trg3 = 1 Then


                    ' This checks for a fixed triangle 30 pixels to the left of the piece at the
                    ' same Top, tested on its d face with colour 2 or 4, and stores chiffre3d.
                    For c = 1 To 61 Step 1 '61 colonnes
                        For d = 2 To 6 Step 2 '3 candidats
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls '10 tour
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()


                                        If triangle16_1.Left - 30 = ctrl2.Left And triangle16_1.Top = ctrl2.Top _
                            Then

                                            If couleur = 2 Or couleur = 4 Then

                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred

                                                trd3 = 1 'CA DROITE FONCTIONNEBIEN


                                            Else
                                                'on laisse la carte à sa place ne rien légender
                                                triangle16_1.Top = triangle16_2.Top
                                                triangle16_1.Left = triangle16_2.Left
                                                triangle16_1.Enabled = True

                                                Exit Sub
                                            End If

                                            '   'on vérifie le jeux marche + on légende  à tout droite ***********************
                                            '3)Ensuite, le haut

                                        End If
                                    End If

                                End If
                            Next
                        Next

                    Next

                End If

                'les +++++++++++++ écrirent les opérations


                If trg3 = 1 Then
                    ' This then checks for a fixed triangle 30 pixels to the right at the same
                    ' Top, tested on its g face with colour 3 or 4. A mismatch undoes the snap, as
                    ' in the other side checks.
                    For f = 1 To 61 Step 1
                        For g = 2 To 6 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then

                                        'identifier la couleur du triangle ou est la piece 16
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle16_1.Left + 30 = ctrl3.Left And triangle16_1.Top = ctrl3.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                                chiffrage()
                                                chiffre3g = chiffreg
                                                trd3 = 1
                                            Else
                                                'on laisse la carte à sa place ne rien légender
                                                triangle16_1.Top = triangle16_2.Top
                                                triangle16_1.Left = triangle16_2.Left
                                                triangle16_1.Enabled = True
                                                Exit Sub
                                            End If

                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' The overlap scan runs once more with the same self-exclusion, after the upward
                ' snap.
                For h = 1 To 61 Step 1
                    For i = 1 To 5 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls  '10 tour
                            If ctrl4.Name = triangle4 Then

                                If ctrl4.Enabled = False Then
                                    If triangle16_1.Top = ctrl4.Top And triangle16_1.Left = ctrl4.Left And ctrl4.Name <> "triangle16_1" Then
                                        triangle16_1.Enabled = True
                                        triangle16_1.Top = triangle16_2.Top 'DE LA 16
                                        triangle16_1.Left = triangle16_2.Left
                                        triangle16_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
                ' The window opens only after the overlap scan has passed, so a rejected drop
                ' never leaves a half-filled window.
                If trg3 = 1 Then




                    ' Row 1 pairs chiffre2h with chiffre1b. Row 2 pairs chiffre3d with chiffre1g
                    ' when trd3 is 1. Row 3 pairs chiffre4h with chiffre1b when trh3 is 1.
                    Dim oppsingle1 As New calculseul()
                    oppsingle1.Show()

                    If operation = 1 Then

                        oppsingle1.chiffre1.Text = chiffre2h
                        oppsingle1.chiffre2.Text = chiffre1b
                        oppsingle1.signe1.Text = "+"
                    ElseIf operation = 2 Then 'Soustraction

                        If chiffre2h > chiffre1b Then
                            oppsingle1.chiffre1.Text = chiffre2h
                            oppsingle1.chiffre2.Text = chiffre1b

                        Else
                            oppsingle1.chiffre1.Text = chiffre1b
                            oppsingle1.chiffre2.Text = chiffre2h

                        End If
                        oppsingle1.signe1.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            oppsingle1.chiffre1.Text = chiffre2h
                            oppsingle1.chiffre2.Text = chiffre1b
                        Else
                            oppsingle1.chiffre1.Text = chiffre1b
                            oppsingle1.chiffre2.Text = chiffre2h
                        End If

                        oppsingle1.signe1.Text = "x"
                    ElseIf operation = 4 Then 'division

                        If chiffre2h > chiffre1b Then
                            oppsingle1.chiffre1.Text = chiffre2h
                            oppsingle1.chiffre2.Text = chiffre1b

                        Else
                            oppsingle1.chiffre1.Text = chiffre1b
                            oppsingle1.chiffre2.Text = chiffre2h

                        End If
                        oppsingle1.signe1.Text = ":"

                    End If

                    If trd3 = 1 Then
                        If operation = 1 Then
                            oppsingle1.chiffre3.Text = chiffre3d
                            oppsingle1.chiffre4.Text = chiffre1g
                            oppsingle1.signe2.Text = "+"
                        ElseIf operation = 2 Then 'Soustraction

                            If chiffre3d > chiffre1g Then
                                oppsingle1.chiffre3.Text = chiffre3d
                                oppsingle1.chiffre4.Text = chiffre1g

                            Else
                                oppsingle1.chiffre3.Text = chiffre1g
                                oppsingle1.chiffre4.Text = chiffre3d

                            End If
                            oppsingle1.signe2.Text = "-"

                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                oppsingle1.chiffre3.Text = chiffre3d
                                oppsingle1.chiffre4.Text = chiffre1g
                            Else
                                oppsingle1.chiffre3.Text = chiffre1g
                                oppsingle1.chiffre4.Text = chiffre3d
                            End If

                            oppsingle1.signe2.Text = "x"
                        ElseIf operation = 4 Then 'division

                            If chiffre3d > chiffre1g Then
                                oppsingle1.chiffre3.Text = chiffre3d
                                oppsingle1.chiffre4.Text = chiffre1g

                            Else
                                oppsingle1.chiffre3.Text = chiffre1g
                                oppsingle1.chiffre4.Text = chiffre3d

                            End If
                            oppsingle1.signe2.Text = ":"

                        End If
                    End If

                    If trh3 = 1 Then
                        If operation = 1 Then
                            oppsingle1.chiffre5.Text = chiffre4h
                            oppsingle1.chiffre6.Text = chiffre1b
                            oppsingle1.signe3.Text = "+"
                        ElseIf operation = 2 Then 'Soustraction

                            If chiffre4h > chiffre1b Then
                                oppsingle1.chiffre5.Text = chiffre4h
                                oppsingle1.chiffre6.Text = chiffre1b

                            Else
                                oppsingle1.chiffre5.Text = chiffre1b
                                oppsingle1.chiffre6.Text = chiffre4h

                            End If
                            oppsingle1.signe3.Text = "-"

                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                oppsingle1.chiffre5.Text = chiffre4h
                                oppsingle1.chiffre6.Text = chiffre1b
                            Else
                                oppsingle1.chiffre5.Text = chiffre1b
                                oppsingle1.chiffre6.Text = chiffre4h
                            End If

                            oppsingle1.signe3.Text = "x"
                        ElseIf operation = 4 Then 'division

                            If chiffre4h > chiffre1b Then
                                oppsingle1.chiffre5.Text = chiffre4h
                                oppsingle1.chiffre6.Text = chiffre1b

                            Else
                                oppsingle1.chiffre5.Text = chiffre1b
                                oppsingle1.chiffre6.Text = chiffre4h

                            End If
                            oppsingle1.signe3.Text = ":"

                        End If
                    End If

                    ' Rows whose flag stayed 0 show "/" and lock their result boxes, as in the
                    ' other two windows.
                    If trd3 = 0 Then

                        oppsingle1.chiffre3.Text = "/"
                        oppsingle1.chiffre4.Text = "/"
                        oppsingle1.resultat2.Text = "/"
                        oppsingle1.resultat2.Enabled = False
                    End If


                    If trh3 = 0 Then

                        oppsingle1.chiffre5.Text = "/"
                        oppsingle1.chiffre6.Text = "/"
                        oppsingle1.resultat3.Text = "/"
                        oppsingle1.resultat3.Enabled = False
                    End If


                    If trd3 = 0 And trh3 = 0 Then

                        oppsingle1.total.Text = "/"
                        oppsingle1.total.Enabled = False
                    End If

                    If chiffremultiple = 1 Then
                        oppsingle1.m1.Text = nombrechiffre & " x"
                        oppsingle1.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            oppsingle1.m3.Text = nombrechiffre & " x"
                            oppsingle1.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            oppsingle1.m5.Text = nombrechiffre & " x"
                            oppsingle1.m6.Text = nombrechiffre & " x"
                        End If

                    End If
                End If
            End If
        End If

        ' Each accepted drop in any scenario adds one to compteurtriangle, which compteur
        ' displays. Paths that exit early never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1 'LE CPT S'INCRÉMENTE savoir
            'premierou suivant
            compteur.Text = compteurtriangle
        End If


        ' When no scenario found an anchor, the piece goes back to triangle16_2's position. Its
        ' Enabled state is unchanged because no snap took place.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle16_1.Top = triangle16_2.Top 'DE LA 16
            triangle16_1.Left = triangle16_2.Left
        End If

    End Sub
End Class
