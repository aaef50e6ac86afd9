Imports AxTransPicture

Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Handles the drop of the red piece triangle55_2. The piece is tried against a neighbour on
    ''' its left, then one on its right, then one above it. The first of these that snaps decides
    ''' which calculation is built, and the later searches are skipped. A colour mismatch or an
    ''' occupied slot sends the piece back to the spot of triangle55_1. The handler then leaves
    ''' without opening a calculation window and without counting the piece.
    ''' </summary>
    Private Sub triangle55_2_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle55_2.MouseUpEvent

        '================
        'condition bouton droit de la souris
        '================
        If e.button = 2 Then ' bouton droit 2
            ' The right button swaps this piece for triangle55_3 and brings that one to the front.
            ' The handler leaves here, so the drop logic below does not run for triangle55_2.
            triangle55_2.Visible = False
            triangle55_3.Visible = True
            triangle55_3.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown; a right-button release leaves it as it was.
        If e.button = 1 Then ' bouton gauche 1
            _mouseDown = False
        End If

        ' These flags are not local, so they must be cleared on every drop. Each branch below is
        ' entered or skipped by testing them. A value left over from the previous drop would pick
        ' the wrong branch or fill a row that has no neighbour. trg marks the snap that starts a
        ' branch; trd and trh mark the second and third neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three digits of this piece: chiffre1g on its left side, chiffre1d on its
        ' right side, and chiffre1h on the side facing the piece above or below. Each one is
        ' paired with the digit on the touching side of a neighbour. A different piece needs
        ' different values here.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 1

        ' Neighbours are looked up by name. a runs from 1 to 61 and b takes 1, 3 and 5, giving
        ' names like triangle12_3. Only these odd suffixes are searched as neighbours; the even
        ' ones are checked further down for occupancy. A name with no control in Panel1 simply
        ' matches nothing.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, because a snapped piece
                        ' is disabled below. The drop must also land at least one triangle1_1
                        ' height above socle1; lower drops are never snapped in this search.
                        If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the 8 letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The length 12 only has to cover the
                            ' longest suffix. The d side of the neighbour is the one touching the
                            ' left side of this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'couleur gauche triange
                            '================================================
                            couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                            '=================================================================
                            If triangle55_2.Top - ctrl.Top <= 10 And triangle55_2.Top - ctrl.Top >= -10 And (triangle55_2.Left - (ctrl.Left + 30) <= 10 And triangle55_2.Left - (ctrl.Left + 30) >= -10) Then 'senslicite gauche triangle
                                ' This test is reached only when the drop lands within 10 px, in
                                ' both directions, of the slot 30 px right of ctrl. For example,
                                ' ctrl at Left 100, Top 200 and a drop at Left 137, Top 195 give 7
                                ' and -5, so the piece snaps to Left 130, Top 200. Only colour 2
                                ' or 4 on that side is accepted.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre2d is copied from chiffred right after chiffrage,
                                    ' because the next lookup reuses the same shared variables.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'Triangle rouge a gauche
                                    '================================================
                                    chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                    '=================================================================
                                    chiffre2d = chiffred

                                    ' The piece is set exactly on the slot because the searches
                                    ' that follow compare Top and Left with exact equality.
                                    ' Disabling the piece marks it as placed, the same way
                                    ' neighbours are recognised. The loop does not stop here, so
                                    ' later controls are compared against the snapped position.
                                    triangle55_2.Top = ctrl.Top
                                    triangle55_2.Left = ctrl.Left + 30
                                    triangle55_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour inside the snap window rejects the whole
                                    ' drop: the piece returns to the spot of triangle55_1, no
                                    ' window opens and the counter does not move.
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left

                                    Exit Sub

                                End If
                            End If

                        End If

                    End If


                Next

            Next

        Next

        ' Once snapped, the piece looks for a neighbour exactly 30 px further right on the same
        ' row. Its g side touches this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' couleur_triangle runs for every disabled control before the
                                ' position test, so couleur only matters for the control that
                                ' passes that test.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'Triangle rouge a droite
                                '===============================================================================
                                couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                '=================================================================
                                If triangle55_2.Left + 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                    ' Only colour 3 or 4 is accepted on that g side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'triangle rouge a gauche
                                        '===============================================================================
                                        chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la droite du triangle rouge.
                                        '=================================================================
                                        chiffre3g = chiffreg
                                        ' trd1 turns on the second calculation row, which pairs
                                        ' chiffre3g with chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' A neighbour already touching the right side with the
                                        ' wrong colour invalidates the snap. Enabled goes back to
                                        ' True so the piece can be picked up again.
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        triangle55_2.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next


            Next

        End If

        '=========================================================================================================================================
        '========================================================================================================================================
        '============================================================================================================================================
        If trg1 = 1 Then
            ' The piece above must sit exactly 53 px higher at the same Left; its b side touches
            ' this piece.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'Triangle rouge en haut
                                '===============================================================================
                                couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                '=================================================================
                                If triangle55_2.Top - 53 = ctrl3.Top And triangle55_2.Left = ctrl3.Left Then
                                    ' Any colour from 1 to 4 is accepted here; any other value
                                    ' rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'TRIANGLE de couleur
                                        '========================================================================
                                        chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la droite du triangle rouge.
                                        '=================================================================
                                        chiffre4b = chiffreb
                                        ' trh1 turns on the third row, which pairs chiffre4b with
                                        ' chiffre1h.
                                        trh1 = 1
                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        triangle55_2.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
        End If

        '====================================================================================
        'Recuperation des valeurs a diposer pour le calcul

        '================================
        'condition pour le triangle en haut

        For h = 1 To 61 Step 1
            ' This is the occupancy check over the even suffixes 2, 4 and 6. A disabled piece
            ' already standing at exactly this spot means the slot is taken, so the drop is
            ' undone. It runs whether or not a snap happened.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle55_2 itself matches h = 55, i = 2 and is disabled once
                            ' snapped. It must be excluded by name, or every snap would reject
                            ' itself.
                            If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then ' ON VERIFIE QUE LE TRIANGLE1 ROUGE POSE PAR LE CLIENT n'est pas l'original situé dans la panel , celui situé dans la panel est forcement en rouge vu qu'il sert de pose pour le tablisimo
                                triangle55_2.Enabled = True
                                triangle55_2.Top = triangle55_1.Top
                                triangle55_2.Left = triangle55_1.Left
                                triangle55_2.Enabled = True

                                Exit Sub
                            End If

                        End If

                    End If


                Next

            Next

        Next
        '=================================================================================================================

        If trg1 = 1 Then
            ' A calculation window opens only when the left-side snap succeeded. Each accepted
            ' drop creates a new calculseul.
            Dim calculul As New calculseul
            calculul.Show()
            Timer2.Enabled = True
            valide.Text = "1" 'ici le calcul2 concatener dans la variable valide va permettre le declenchenement du timer2 par le timer1 du calcul
            'fin animation pour le calcul en haut

            '========================================
            'cas ou le chiffre de gauche vertcal est 6 
            'imaginer si le total est 2018 et que vous avez deja ramassé le triangle avec la valeur 2 et le triangle avec la valeur 1 (ici le chiffre a gauche ROUGE est 2("chiffre2d") et celui a gauche bleu(chiffre1g) est egale a  1 ).on aura donc 1+2=3 ensuite apres on ramasse le triangle avec la valeur 0 on aura donc 3+0=3 donc :chiffre1d="3 ,chiffre1g="1" and chiffre2d="2"
            If operation = 1 Then
                'les chiffres bleus represente les chiffres du total et les chiffres rouge ceux des triangles selectionnés
                calculul.chiffre1.Text = chiffre2d
                ' Addition keeps the neighbour's digit first and this piece's digit second.
                calculul.chiffre2.Text = chiffre1g
                calculul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' The larger digit goes first so the difference is never negative. With chiffre2d
                ' = 3 and chiffre1g = 5, the row reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    calculul.chiffre1.Text = chiffre2d
                    calculul.chiffre2.Text = chiffre1g

                Else
                    calculul.chiffre1.Text = chiffre1g
                    calculul.chiffre2.Text = chiffre2d

                End If
                calculul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2 with even odds. The factor order is picked
                ' at random because it does not change the product.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculul.chiffre1.Text = chiffre2d
                    calculul.chiffre2.Text = chiffre1g

                Else
                    calculul.chiffre1.Text = chiffre1g
                    calculul.chiffre2.Text = chiffre2d

                End If
                calculul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the first number is
                ' never smaller than the second. The order alone does not make the quotient whole.
                If chiffre2d > chiffre1g Then
                    calculul.chiffre1.Text = chiffre2d
                    calculul.chiffre2.Text = chiffre1g

                Else
                    calculul.chiffre1.Text = chiffre1g
                    calculul.chiffre2.Text = chiffre2d

                End If
                calculul.signe1.Text = ":"

            End If


            ' The second row is filled only when a right-hand neighbour was found; otherwise it is
            ' blanked further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculul.chiffre3.Text = chiffre3g
                    calculul.chiffre4.Text = chiffre1d
                    calculul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculul.chiffre3.Text = chiffre3g
                        calculul.chiffre4.Text = chiffre1d

                    Else
                        calculul.chiffre3.Text = chiffre1d
                        calculul.chiffre4.Text = chiffre3g

                    End If
                    calculul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculul.chiffre3.Text = chiffre3g
                        calculul.chiffre4.Text = chiffre1d

                    Else
                        calculul.chiffre3.Text = chiffre1d
                        calculul.chiffre4.Text = chiffre3g

                    End If
                    calculul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculul.chiffre3.Text = chiffre3g
                        calculul.chiffre4.Text = chiffre1d

                    Else
                        calculul.chiffre3.Text = chiffre1d
                        calculul.chiffre4.Text = chiffre3g

                    End If
                    calculul.signe2.Text = ":"

                End If


            End If

            ' The third row is filled only when a neighbour above was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculul.chiffre5.Text = chiffre4b
                    calculul.chiffre6.Text = chiffre1h
                    calculul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculul.chiffre5.Text = chiffre4b
                        calculul.chiffre6.Text = chiffre1h

                    Else
                        calculul.chiffre5.Text = chiffre1h
                        calculul.chiffre6.Text = chiffre4b

                    End If
                    calculul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculul.chiffre5.Text = chiffre4b
                        calculul.chiffre6.Text = chiffre1h

                    Else
                        calculul.chiffre5.Text = chiffre1h
                        calculul.chiffre6.Text = chiffre4b

                    End If
                    calculul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculul.chiffre5.Text = chiffre4b
                        calculul.chiffre6.Text = chiffre1h

                    Else
                        calculul.chiffre5.Text = chiffre1h
                        calculul.chiffre6.Text = chiffre4b

                    End If
                    calculul.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour shows "/" in all its boxes, and its result box is disabled
            ' so it cannot be answered.
            If trd1 = 0 Then
                calculul.chiffre3.Text = "/"
                calculul.chiffre4.Text = "/"

                calculul.resultat2.Text = "/"
                calculul.resultat2.Enabled = False

            End If

            ' Same blanking for the third row.
            If trh1 = 0 Then
                calculul.chiffre5.Text = "/"
                calculul.chiffre6.Text = "/"

                calculul.resultat3.Text = "/"
                calculul.resultat3.Enabled = False

            End If

            ' With only the first row in use, the total is blanked and disabled as well. A total
            ' is asked for only when at least two calculations are shown.
            If trd1 = 0 And trh1 = 0 Then
                calculul.total.Text = "/"
                calculul.total.Enabled = False

            End If

            '========================================
            'cas ou le chiffre de gauche vertcal est 1 et celui de droite est 2=1+1
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each row in use gets nombrechiffre and " x" in front.
                ' Rows with no neighbour keep their labels unchanged.
                calculul.m1.Text = nombrechiffre & " x"
                calculul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculul.m3.Text = nombrechiffre & " x"
                    calculul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculul.m5.Text = nombrechiffre & " x"
                    calculul.m6.Text = nombrechiffre & " x"
                End If

            End If

            'fin de la condition pour le calcul du triangles de gauche

        End If

        '===========================================================================================================
        '===========================================================================================================
        '========================================================================================================

        'PARTIR DES TRIANGLES A DROITE

        '=========================================================================================================
        If trg1 = 0 Then

            '=================================D
            For a = 1 To 61 Step 1
                ' This mirrors the search above and runs only when no left-side snap happened.
                ' Here the neighbour lies to the right, and the piece snaps 30 px to its left.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The g side of the neighbour is the one touching this piece's
                                ' right side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'couleur gauche triange
                                '================================================
                                couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                '=================================================================
                                If triangle55_2.Top - ctrl.Top <= 10 And triangle55_2.Top - ctrl.Top >= -10 And triangle55_2.Left - (ctrl.Left - 30) <= 10 And triangle55_2.Left - (ctrl.Left - 30) >= -10 Then 'senslicite DROITE triangle
                                    ' The window is the same ±10 px, now around ctrl.Left - 30.
                                    ' For example, ctrl at Left 100 and a drop at Left 65 give 65
                                    ' - 70 = -5, so the piece snaps to Left 70. Only colour 3 or 4
                                    ' is accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'Triangle rouge a gauche
                                        '================================================
                                        chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                        '=================================================================
                                        chiffre2g = chiffreg

                                        triangle55_2.Top = ctrl.Top
                                        triangle55_2.Left = ctrl.Left - 30
                                        triangle55_2.Enabled = False
                                        ' gauche is set only in this branch; no other branch of
                                        ' this handler changes it.
                                        trg2 = 1 'fait savoir que le triangle vert se situe a droite du triangle rouge
                                        gauche = 1
                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left

                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Next, a neighbour exactly 30 px to the left on the same row. Its d side must be
            ' colour 2 or 4, and chiffre3d is then paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'Triangle rouge a droite
                                    '===============================================================================
                                    couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                    '=================================================================
                                    If triangle55_2.Left - 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'triangle rouge a gauche
                                            '===============================================================================
                                            chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la droite du triangle rouge.
                                            '=================================================================
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' As in the left branch, a wrong colour on an exact
                                            ' neighbour undoes the snap and re-enables the piece.
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next


                Next

            End If

            '=========================================================================================================================================
            '========================================================================================================================================
            '============================================================================================================================================
            If trg2 = 1 Then
                ' The neighbour above is tested as in the left branch: exactly 53 px higher, same
                ' Left, colour 1 to 4.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'Triangle rouge en haut
                                    '===============================================================================
                                    couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                    '=================================================================
                                    If triangle55_2.Top - 53 = ctrl3.Top And triangle55_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'TRIANGLE de couleur
                                            '========================================================================
                                            chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la droite du triangle rouge.
                                            '=================================================================
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            '====================================================================================
            'Recuperation des valeurs a diposer pour le calcul

            '================================
            'condition pour le triangle en haut

            For h = 1 To 61 Step 1
                ' Same occupancy check; triangle55_2 is excluded by name for the same reason as
                ' above.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then ' ON VERIFIE QUE LE TRIANGLE2 ROUGE POSE PAR LE CLIENT n'est pas l'original situé dans la panel , celui situé dans la panel est forcement en rouge vu qu'il sert de pose pour le tablisimo
                                    triangle55_2.Enabled = True

                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left

                                    triangle55_2.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If


                    Next

                Next

            Next
            '=================================================================================================================

            '==========================================

            If trg2 = 1 Then
                ' The window opens only when the right-side snap succeeded.
                Dim calculul As New calculseul
                calculul.Show()
                Timer2.Enabled = True
                valide.Text = "1" 'ici le calcul2 concatener dans la variable valide va permettre le declenchenement du timer2 par le timer1 du calcul
                'fin animation pour le calcul en haut

                '========================================
                'cas ou le chiffre de gauche vertcal est 6 
                'imaginer si le total est 2018 et que vous avez deja ramassé le triangle avec la valeur 2 et le triangle avec la valeur 1 (ici le chiffre a gauche ROUGE est 2("chiffre2d") et celui a gauche bleu(chiffre1g) est egale a  1 ).on aura donc 1+2=3 ensuite apres on ramasse le triangle avec la valeur 0 on aura donc 3+0=3 donc :chiffre1d="3 ,chiffre1g="1" and chiffre2d="2"
                If operation = 1 Then
                    'les chiffres bleus represente les chiffres du total et les chiffres rouge ceux des triangles selectionnés
                    calculul.chiffre1.Text = chiffre2g
                    ' In this branch the first row pairs the neighbour's left digit chiffre2g with
                    ' this piece's right digit chiffre1d.
                    calculul.chiffre2.Text = chiffre1d
                    calculul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first, as above, so the subtraction never goes below zero.
                    If chiffre2g > chiffre1d Then
                        calculul.chiffre1.Text = chiffre2g
                        calculul.chiffre2.Text = chiffre1d
                    Else
                        calculul.chiffre1.Text = chiffre1d
                        calculul.chiffre2.Text = chiffre2g

                    End If
                    calculul.signe1.Text = "-"


                ElseIf operation = 3 Then
                    ' Random factor order, 1 or 2 with even odds, as in the left branch.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculul.chiffre1.Text = chiffre2g
                        calculul.chiffre2.Text = chiffre1d
                    Else
                        calculul.chiffre1.Text = chiffre1d
                        calculul.chiffre2.Text = chiffre2g

                    End If
                    calculul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculul.chiffre1.Text = chiffre2g
                        calculul.chiffre2.Text = chiffre1d

                    Else
                        calculul.chiffre1.Text = chiffre1d
                        calculul.chiffre2.Text = chiffre2g

                    End If
                    calculul.signe1.Text = ":"

                End If


                ' The second row here is the neighbour on the left: chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculul.chiffre3.Text = chiffre3d
                        calculul.chiffre4.Text = chiffre1g
                        calculul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculul.chiffre3.Text = chiffre3d
                            calculul.chiffre4.Text = chiffre1g

                        Else
                            calculul.chiffre3.Text = chiffre1g
                            calculul.chiffre4.Text = chiffre3d

                        End If
                        calculul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculul.chiffre3.Text = chiffre3d
                            calculul.chiffre4.Text = chiffre1g

                        Else
                            calculul.chiffre3.Text = chiffre1g
                            calculul.chiffre4.Text = chiffre3d

                        End If
                        calculul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculul.chiffre3.Text = chiffre3d
                            calculul.chiffre4.Text = chiffre1g

                        Else
                            calculul.chiffre3.Text = chiffre1g
                            calculul.chiffre4.Text = chiffre3d

                        End If
                        calculul.signe2.Text = ":"

                    End If


                End If

                ' The third row is the piece above, with the same pairing as in the left branch.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculul.chiffre5.Text = chiffre4b
                        calculul.chiffre6.Text = chiffre1h
                        calculul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculul.chiffre5.Text = chiffre4b
                            calculul.chiffre6.Text = chiffre1h

                        Else
                            calculul.chiffre5.Text = chiffre1h
                            calculul.chiffre6.Text = chiffre4b

                        End If
                        calculul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculul.chiffre5.Text = chiffre4b
                            calculul.chiffre6.Text = chiffre1h

                        Else
                            calculul.chiffre5.Text = chiffre1h
                            calculul.chiffre6.Text = chiffre4b

                        End If
                        calculul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculul.chiffre5.Text = chiffre4b
                            calculul.chiffre6.Text = chiffre1h

                        Else
                            calculul.chiffre5.Text = chiffre1h
                            calculul.chiffre6.Text = chiffre4b

                        End If
                        calculul.signe3.Text = ":"

                    End If
                End If

                ' Missing neighbours are blanked with "/" and disabled, as in the left branch.
                If trd2 = 0 Then
                    calculul.chiffre3.Text = "/"
                    calculul.chiffre4.Text = "/"

                    calculul.resultat2.Text = "/"
                    calculul.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calculul.chiffre5.Text = "/"
                    calculul.chiffre6.Text = "/"

                    calculul.resultat3.Text = "/"
                    calculul.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculul.total.Text = "/"
                    calculul.total.Enabled = False

                End If

                '========================================
                'cas ou le chiffre de gauche vertcal est 1 et celui de droite est 2=1+1
                If chiffremultiple = 1 Then
                    ' The prefix is added only to rows in use.
                    calculul.m1.Text = nombrechiffre & " x"
                    calculul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculul.m3.Text = nombrechiffre & " x"
                        calculul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculul.m5.Text = nombrechiffre & " x"
                        calculul.m6.Text = nombrechiffre & " x"
                    End If

                End If

                'fin de la condition pour le calcul des triangles de droite

            End If

        End If


        '==========================================================================================================
        '========================================================================================================
        '===========================================================================================================
        'PARTIR DEU TRIANGLE DU BAS
        'CALCUL AU CENTRE

        If trg1 = 0 And trg2 = 0 Then
            '===========================================================
            For a = 1 To 61 Step 1
                ' This is the third and last attempt, made only when neither side snapped. The
                ' piece is dropped under a neighbour and snaps 53 px below it at the same Left.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The height limit above socle1 applies here too.
                            If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The b side of the neighbour is the one facing this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'couleur gauche triange
                                '================================================
                                couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                '=================================================================
                                If triangle55_2.Top - ctrl.Top - 53 <= 10 And triangle55_2.Top - ctrl.Top - 53 >= -10 And (triangle55_2.Left - ctrl.Left <= 10 And triangle55_2.Left - ctrl.Left >= -10) Then 'senslicite gauche triangle
                                    ' Here Top - ctrl.Top - 53 and Left - ctrl.Left must both be
                                    ' within ±10. For example, ctrl at Top 200, Left 100 and a
                                    ' drop at Top 258, Left 96 give 5 and -4, so the piece snaps
                                    ' to Top 253, Left 100. Any colour from 1 to 4 is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'Triangle rouge a gauche
                                        '================================================
                                        chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                        '=================================================================
                                        chiffre2b = chiffreb

                                        ' This is an exact snap, so the side searches below can
                                        ' use equality.
                                        triangle55_2.Top = ctrl.Top + 53
                                        triangle55_2.Left = ctrl.Left
                                        triangle55_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left

                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' In this branch the second row is the neighbour exactly 30 px to the left. Its d side
            ' must be colour 2 or 4, and chiffre3d is then paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'Triangle rouge a droite
                                    '===============================================================================
                                    couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                    '=================================================================
                                    If triangle55_2.Left - 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'triangle rouge a gauche
                                            '===============================================================================
                                            chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la droite du triangle rouge.
                                            '=================================================================
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next


                Next

            End If

            '=========================================================================================================================================
            '========================================================================================================================================
            '============================================================================================================================================

            If trg3 = 1 Then
                ' trh3 marks the neighbour exactly 30 px to the right in this branch. Its g side
                ' must be colour 3 or 4, and chiffre4g is then paired with chiffre1d.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'Triangle rouge en haut
                                    '===============================================================================
                                    couleur_triangle() 'la procedure couleur_triangle est celle qui recupere la valeur du chiffre a la gauche du triangle rouge.
                                    '=================================================================
                                    If triangle55_2.Left + 30 = ctrl3.Left And triangle55_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'TRIANGLE de couleur
                                            '========================================================================
                                            chiffrage() 'la procedure chiffrage est celle qui recupere la valeur du chiffre a la droite du triangle rouge.
                                            '=================================================================
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            '====================================================================================
            'Recuperation des valeurs a diposer pour le calcul

            '================================
            'condition pour le triangle en haut

            For h = 1 To 61 Step 1
                ' Same occupancy check, run before the window opens.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then ' ON VERIFIE QUE LE TRIANGLE3 ROUGE POSE PAR LE CLIENT n'est pas l'original situé dans la panel , celui situé dans la panel est forcement en rouge vu qu'il sert de pose pour le tablisimo
                                    triangle55_2.Enabled = True
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left

                                    triangle55_2.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The window opens only when the snap below a neighbour succeeded.
            If trg3 = 1 Then
                Dim calculul As New calculseul
                calculul.Show()
                Timer2.Enabled = True
                valide.Text = "1" 'ici le calcul2 concatener dans la variable valide va permettre le declenchenement du timer2 par le timer1 du calcul
                'fin animation pour le calcul en haut

                '========================================
                'cas ou le chiffre de gauche vertcal est 6 
                'imaginer si le total est 2018 et que vous avez deja ramassé le triangle avec la valeur 2 et le triangle avec la valeur 1 (ici le chiffre a gauche ROUGE est 2("chiffre2d") et celui a gauche bleu(chiffre1g) est egale a  1 ).on aura donc 1+2=3 ensuite apres on ramasse le triangle avec la valeur 0 on aura donc 3+0=3 donc :chiffre1d="3 ,chiffre1g="1" and chiffre2d="2"
                If operation = 1 Then
                    'les chiffres bleus represente les chiffres du total et les chiffres rouge ceux des triangles selectionnés
                    calculul.chiffre1.Text = chiffre2b
                    ' The first row here pairs the neighbour's b digit chiffre2b with this piece's
                    ' chiffre1h.
                    calculul.chiffre2.Text = chiffre1h
                    calculul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first, so the subtraction never goes below zero.
                    If chiffre2b > chiffre1h Then
                        calculul.chiffre1.Text = chiffre2b
                        calculul.chiffre2.Text = chiffre1h
                    Else
                        calculul.chiffre1.Text = chiffre1h
                        calculul.chiffre2.Text = chiffre2b

                    End If
                    calculul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculul.chiffre1.Text = chiffre2b
                        calculul.chiffre2.Text = chiffre1h

                    Else
                        calculul.chiffre1.Text = chiffre1h
                        calculul.chiffre2.Text = chiffre2b

                    End If
                    calculul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculul.chiffre1.Text = chiffre2b
                        calculul.chiffre2.Text = chiffre1h
                    Else
                        calculul.chiffre1.Text = chiffre1h
                        calculul.chiffre2.Text = chiffre2b
                    End If
                    calculul.signe1.Text = ":"

                End If


                ' Second row: the left neighbour, chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculul.chiffre3.Text = chiffre3d
                        calculul.chiffre4.Text = chiffre1g
                        calculul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculul.chiffre3.Text = chiffre3d
                            calculul.chiffre4.Text = chiffre1g

                        Else
                            calculul.chiffre3.Text = chiffre1g
                            calculul.chiffre4.Text = chiffre3d

                        End If
                        calculul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculul.chiffre3.Text = chiffre3d
                            calculul.chiffre4.Text = chiffre1g

                        Else
                            calculul.chiffre3.Text = chiffre1g
                            calculul.chiffre4.Text = chiffre3d

                        End If
                        calculul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculul.chiffre3.Text = chiffre3d
                            calculul.chiffre4.Text = chiffre1g

                        Else
                            calculul.chiffre3.Text = chiffre1g
                            calculul.chiffre4.Text = chiffre3d

                        End If
                        calculul.signe2.Text = ":"

                    End If

                End If

                ' Third row: the right neighbour, chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculul.chiffre5.Text = chiffre4g
                        calculul.chiffre6.Text = chiffre1d
                        calculul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculul.chiffre5.Text = chiffre4g
                            calculul.chiffre6.Text = chiffre1d

                        Else
                            calculul.chiffre5.Text = chiffre1d
                            calculul.chiffre6.Text = chiffre4g

                        End If
                        calculul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculul.chiffre5.Text = chiffre4g
                            calculul.chiffre6.Text = chiffre1d

                        Else
                            calculul.chiffre5.Text = chiffre1d
                            calculul.chiffre6.Text = chiffre4g

                        End If
                        calculul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculul.chiffre5.Text = chiffre4g
                            calculul.chiffre6.Text = chiffre1d


                        Else
                            calculul.chiffre5.Text = chiffre1d
                            calculul.chiffre6.Text = chiffre4g

                        End If
                        calculul.signe3.Text = ":"

                    End If
                End If

                ' Missing neighbours are blanked with "/" and disabled.
                If trd3 = 0 Then
                    calculul.chiffre3.Text = "/"
                    calculul.chiffre4.Text = "/"

                    calculul.resultat2.Text = "/"
                    calculul.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calculul.chiffre5.Text = "/"
                    calculul.chiffre6.Text = "/"

                    calculul.resultat3.Text = "/"
                    calculul.resultat3.Enabled = False

                End If

                ' With only the vertical pair shown, the total is blanked as well.
                If trd3 = 0 And trh3 = 0 Then
                    calculul.total.Text = "/"
                    calculul.total.Enabled = False

                End If

                '========================================
                'cas ou le chiffre de gauche vertcal est 1 et celui de droite est 2=1+1
                If chiffremultiple = 1 Then
                    calculul.m1.Text = nombrechiffre & " x"
                    calculul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculul.m3.Text = nombrechiffre & " x"
                        calculul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculul.m5.Text = nombrechiffre & " x"
                        calculul.m6.Text = nombrechiffre & " x"
                    End If

                End If

                'fin de la condition pour le calcul des triangles du Bas

            End If
        End If

        'REMETTRE LES TRIANGLES EN PLACE APRES JUSTE UN CALCUL

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No branch snapped, including drops too low above socle1, so the piece returns to the
            ' spot of triangle55_1.
            triangle55_2.Top = triangle55_1.Top
            triangle55_2.Left = triangle55_1.Left

        End If

        ' Only an accepted snap is counted. Every rejection has already left the handler through
        ' Exit Sub, so it never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
