' Handles the release of the draggable triangle piece triangle38_1 on Panel1. It tries to lock the
' piece against one already placed and then opens an arithmetic exercise for each pair of touching
' sides. Three anchor tests run in a fixed order: with the piece 30 pixels right of a placed
' piece, then 30 pixels left of one, then 53 pixels above one. Each later test runs only when the
' earlier ones found nothing, so at most one calculseul window opens per release. State moves
' through form fields: couleur1 or chiffre names a side before couleur_triangle or chiffrage is
' called, and the results are read back from couleur, chiffred, chiffreg and chiffreh. A piece
' that fails a colour or occupancy check goes back to where triangle38_2 sits.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece. Any button other than the right one (2) goes on
    ''' into the placement logic, so the piece ends up anchored, rejected or sent back to
    ''' triangle38_2's position.
    ''' </summary>
    Private Sub triangle38_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_1.MouseUpEvent
        ' A right-button release swaps this piece for triangle38_2 and brings that one to the
        ' front. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle38_1.Visible = False
            triangle38_2.Visible = True
            triangle38_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears the form-level _mouseDown flag; other non-right buttons
            ' leave it as it was.
            _mouseDown = False
        End If

        ' At most one of these forms is ever created per release, because the second and third
        ' directions are tried only while the earlier anchor flags are still 0.
        Dim calcul1, calcul2, calcul3 As calculseul
        'triangle de gauche
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own sides, and each form line pairs one of them
        ' with the value read from the touching side. With operation 1 and chiffre2d = 5, the
        ' first line of calcul1 reads 5 + 9.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 8
        'vérif triangle gauche
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' For a = 12 and b = 4 the name is "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' Only disabled pieces count as anchors, and the disabled flag is what this
                    ' handler sets once a piece is locked. The anchor's top must also lie above
                    ' socle1's top by more than one triangle1_1 height.
                    If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                        'vérif couleur
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        ' couleur1 must be set before this call, because the test below reads the
                        ' colour code back from the shared couleur field.
                        Call couleur_triangle()
                        ' Accepts the drop if the piece is within 10 pixels on both axes of the
                        ' spot 30 pixels right of the anchor. For an anchor at Left 100 and Top
                        ' 200, any Left from 120 to 140 with any Top from 190 to 210 qualifies.
                        If triangle38_1.Top - ctrl.Top <= 10 And triangle38_1.Top - ctrl.Top >= -10 And triangle38_1.left - (ctrl.Left + 30) <= 10 And triangle38_1.left - (ctrl.Left + 30) >= -10 Then
                            ' The anchor's d side accepts only colour codes 1 or 4. Any other code
                            ' rejects the drop, even if the position matched.
                            If couleur = 1 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                Call chiffrage()
                                ' Stored as chiffre2d, the anchor-side value that the first form
                                ' line later pairs with chiffre1g.
                                chiffre2d = chiffred
                                ' Snapping to exact coordinates matters because the neighbour and
                                ' occupancy scans that follow compare positions with strict
                                ' equality.
                                triangle38_1.Top = ctrl.Top
                                triangle38_1.left = ctrl.Left + 30
                                ' Disabling marks the piece as placed, the same flag the scans in
                                ' this handler use to recognise locked pieces.
                                triangle38_1.Enabled = False
                                ' The scan goes on after a snap, so a later piece in range can
                                ' snap the piece again from its new position, or reject it if the
                                ' colour is wrong.
                                trg1 = 1
                            Else
                                ' A rejected drop returns to triangle38_2's position and leaves
                                ' the handler before any form opens or the counter changes.
                                triangle38_1.Top = triangle38_2.Top
                                triangle38_1.left = triangle38_2.left
                                Exit Sub
                            End If
                        End If
                    End If

                Next ctrl
            Next b
        Next a

        'triangle de droite 

        If trg1 = 1 Then

            ' With the anchor found, looks for a placed even piece exactly 30 pixels to the right
            ' at the same Top, whose g side must have colour 3 or 4.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If Not ctrl2.Enabled Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Strict equality works here only because the anchor step copied
                                ' exact coordinates into triangle38_1.
                                If triangle38_1.left + 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g becomes the value for the second form line,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.left = triangle38_2.left
                                        ' The anchor step had disabled the piece, so a rejection
                                        ' here must enable it again, or it would stay locked at
                                        ' its starting spot.
                                        triangle38_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next ctrl2
                Next d
            Next c

        End If

        ' Looks for a placed even piece at the same Left whose Top is exactly 53 greater. For
        ' triangle38_1 at Top 200, that is a piece at Top 253. Its h side must have colour 2 or 4.
        If trg1 = 1 Then
            'triangle du haut

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                If triangle38_1.Top + 53 = ctrl3.Top And triangle38_1.left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h feeds the third form line, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.left = triangle38_2.left
                                        triangle38_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next ctrl3
                Next g
            Next f

        End If

        ' Occupancy check against the odd-suffix pieces triangle1_1 through triangle61_5. It finds
        ' any placed one already sitting at exactly this spot.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test is needed because triangle38_1 has an odd suffix, is
                            ' now disabled and sits at its own position, so it would otherwise
                            ' match itself.
                            If triangle38_1.Top = ctrl4.Top And triangle38_1.left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                                ' Undoes the snap: the piece is enabled again and returned to
                                ' triangle38_2's position, and no form or count follows.
                                triangle38_1.Enabled = True
                                triangle38_1.Top = triangle38_2.Top
                                triangle38_1.left = triangle38_2.left
                                triangle38_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        'calculs
        'triangle à gauche
        If trg1 = 1 Then
            calcul1 = New calculseul
            ' Opens the exercise form for the first direction. The rest of this block fills its
            ' labels chiffre1 to chiffre6, signe1 to signe3 and m1 to m6.
            calcul1.Show()
            'signes

            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the larger value first: with chiffre2d = 3 and
                ' chiffre1g = 9, the line reads 9 - 3. Equal values take the Else branch, which
                ' shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Reseeds the generator from the system timer before drawing the random order.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. This picks which factor is shown first, each with the same chance.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            'second
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            'trhaut
            If trh1 = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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


            'triangle non modifiés
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' With only the first line filled, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            'chiffremultiple
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        'triangle à droite
        If trg1 = 0 Then
            ' Second direction, tried only when no anchor was found on the right. The piece is now
            ' checked 30 pixels to the left of a placed even piece, against that piece's g side.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            'vérif couleur
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            Call couleur_triangle()
                            ' Tolerance window centred on ctrl.Left - 30. For an anchor at Left
                            ' 100, any Left from 60 to 80 qualifies, together with a Top within 10
                            ' pixels.
                            If triangle38_1.Top - ctrl.Top <= 10 And triangle38_1.Top - ctrl.Top >= -10 And triangle38_1.left - (ctrl.Left - 30) <= 10 And triangle38_1.left - (ctrl.Left - 30) >= -10 Then
                                ' The g side accepts colour codes 3 or 4 only.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    Call chiffrage()
                                    chiffre2g = chiffreg
                                    triangle38_1.Top = ctrl.Top
                                    triangle38_1.left = ctrl.Left - 30
                                    triangle38_1.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only in this branch, and this handler
                                    ' never resets it.
                                    gauche = 1
                                Else
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.left = triangle38_2.left
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl
                Next b
            Next a
            ' Looks for a placed even piece exactly 30 pixels left of the snapped position whose d
            ' side has colour 1 or 4.
            If trg2 = 1 Then
                'triangle de droite 

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle38_1.left - 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d goes into the second line of calcul2,
                                            ' paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle38_1.Top = triangle38_2.Top
                                            triangle38_1.left = triangle38_2.left
                                            triangle38_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            If trg2 = 1 Then
                'triangle du haut

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    ' Same lower-neighbour rule as the first direction: same Left,
                                    ' Top exactly 53 greater, h side coloured 2 or 4.
                                    If triangle38_1.Top + 53 = ctrl3.Top And triangle38_1.left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle38_1.Top = triangle38_2.Top
                                            triangle38_1.left = triangle38_2.left
                                            triangle38_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If
                        Next ctrl3
                    Next g
                Next f

            End If

            ' Repeats the occupancy check for the new spot, excluding triangle38_1 by name for the
            ' same reason as before.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle38_1.Top = ctrl4.Top And triangle38_1.left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                                    triangle38_1.Enabled = True
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.left = triangle38_2.left
                                    triangle38_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            'calculs
            If trg2 = 1 Then
                ' Opens the form for the second direction. The first line pairs the anchor's g
                ' value with this piece's chiffre1d.
                calcul2 = New calculseul
                calcul2.Show()
                'signes

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first, as before: chiffre2g = 7 and chiffre1d = 4 give 7 - 4 or
                    ' 7 : 4.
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
                    mul = Int((2 * Rnd()) + 1)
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
                'second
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
                        mul = Int((2 * Rnd()) + 1)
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

                'trhaut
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
                        mul = Int((2 * Rnd()) + 1)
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


                'triangle non modifiés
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

                'chiffremultiple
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
        ' Third direction, tried only when both side anchors failed. The piece is checked 53
        ' pixels above a placed even piece, against that piece's h side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            'vérif couleur
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            Call couleur_triangle()
                            ' The terms Top - ctrl.Top + 53 stay within ±10 when the piece's Top
                            ' is within 10 of ctrl.Top - 53. For an anchor at Top 300, any Top
                            ' from 237 to 257 qualifies, together with a Left within 10 pixels.
                            If triangle38_1.Top - ctrl.Top + 53 <= 10 And triangle38_1.Top - ctrl.Top + 53 >= -10 And triangle38_1.left - ctrl.Left <= 10 And triangle38_1.left - ctrl.Left >= -10 Then
                                ' The h side accepts colour codes 2 or 4 only.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    Call chiffrage()
                                    ' chiffre2h goes into the first line of calcul3, paired with
                                    ' chiffre1b.
                                    chiffre2h = chiffreh
                                    ' Snaps exactly 53 pixels above the anchor at the same Left,
                                    ' so the later scans can use strict equality.
                                    triangle38_1.Top = ctrl.Top - 53
                                    triangle38_1.left = ctrl.Left
                                    triangle38_1.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.left = triangle38_2.left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Looks for a placed even piece 30 pixels to the left whose d side has colour 1 or 4.
            ' A match sets trd3 and stores chiffre3d.
            If trg3 = 1 Then
                'triangle de droite 

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle38_1.left - 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_1.Top = triangle38_2.Top
                                            triangle38_1.left = triangle38_2.left
                                            triangle38_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Looks for a placed even piece 30 pixels to the right whose g side has colour 3 or 4.
            ' A match also sets trd3 and stores its value in chiffre3g.
            If trg3 = 1 Then
                'triangle de gauche 

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle38_1.left + 30 = ctrl3.Left And triangle38_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle38_1.Top = triangle38_2.Top
                                            triangle38_1.left = triangle38_2.left
                                            triangle38_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Final occupancy check for the spot above the anchor. As in the other directions, a
            ' hit undoes the snap and leaves the handler.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle38_1.Top = ctrl4.Top And triangle38_1.left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                                    triangle38_1.Enabled = True
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.left = triangle38_2.left
                                    triangle38_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            'calculs
            If trg3 = 1 Then
                ' Opens the form for the third direction. Its second line reads chiffre3d against
                ' chiffre1g.
                calcul3 = New calculseul
                calcul3.Show()
                'signes

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction and division, as in the other forms.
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
                    mul = Int((2 * Rnd()) + 1)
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
                'second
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
                        mul = Int((2 * Rnd()) + 1)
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

                'trhaut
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
                        mul = Int((2 * Rnd()) + 1)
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


                'triangle non modifiés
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

                'chiffremultiple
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
        ' Counts one placement per release that ended anchored. Every rejection left the handler
        ' earlier, so failed drops are never counted. The running total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor in any direction sends the piece back to triangle38_2's position. Enabled is
        ' not touched here because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_1.Top = triangle38_2.Top
            triangle38_1.left = triangle38_2.left
        End If
    End Sub
End Class
