' Handles the mouse release over the draggable piece triangle10_3 on panel1. A right click swaps
' the piece for triangle10_4. Any other release tries up to three placements against triangles
' already set down (disabled): 30 pixels right of one, then 30 pixels left of one, then 53 pixels
' above one, each tried only when the earlier ones did not snap. Each placement reads a
' neighbour's colour through couleur1, couleur_triangle and couleur, and its number through
' chiffre, chiffrage and chiffreg, chiffred or chiffreh, so every key must be set before its call
' and the result read right after. A snap opens a calculseul form showing up to three number pairs
' with the sign chosen by operation, and it increments compteurtriangle. A colour mismatch or an
' overlap returns the piece to triangle10_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle10_3 and returns nothing. The outcome is the
    ''' piece's final Top, Left, Enabled and Visible state, the nine trg/trd/trh flags, at most one
    ''' new calculseul form, and the counter. Every rejection ends with Exit Sub, so later steps
    ''' such as the counter update only run for drops that were kept or never matched.
    ''' </summary>
    Private Sub triangle10_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_3.MouseUpEvent
        ' Button value 2 is the right button. The piece is swapped for triangle10_4, which is
        ' shown and raised above overlapping controls, and the handler stops before any placement
        ' logic.
        If e.button = 2 Then
            triangle10_3.Visible = False
            triangle10_4.Visible = True
            triangle10_4.BringToFront()
            Exit Sub

        End If
        ' Only button 1 clears _mouseDown. The placement logic below runs for any button but the
        ' right one.
        If e.button = 1 Then _mouseDown = False
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers that the forms below pair against neighbours' numbers: chiffre1g against a
        ' d value, chiffre1d against a g value and chiffre1b against an h value.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 7


        ' First attempt. Build every name from triangle1_2 to triangle61_6 (a from 1 to 61, b = 2,
        ' 4, 6, so 183 names) and walk panel1.Controls to find the control carrying each one. A
        ' name with no matching control is skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Concatenation gives names such as "triangle10_4" for a = 10, b = 4.
                triangle = ("triangle") & a & "_" & b


                For Each ctrl In panel1.Controls ' on vérifie les présence de triangle avoisinant contre le triangle rouge sur 1 cases 
                    If ctrl.Name = triangle Then
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then ' si le triangle trouvé est inactif et si son top est inférieur au top de la case 1 -pixel d'un triangle 

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle10_4 yields the key "coul10_4d". couleur is read right after
                            ' couleur_triangle, so couleur1 has to be set first.
                            couleur1 = ("coul") & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Snap tolerance of 10 pixels each way around the spot 30 pixels right
                            ' of the found triangle. Example: found control at Top 100, Left 200,
                            ' piece dropped at Top 106, Left 224. Then 106 - 100 = 6 and 224 - 230
                            ' = -6, both within ±10, so the piece snaps to Top 100, Left 230.
                            If triangle10_3.Top - ctrl.Top <= 10 And triangle10_3.Top - ctrl.Top >= -10 And triangle10_3.Left - (ctrl.Left + 30) <= 10 And triangle10_3.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only drops inside the tolerance box reach this test, so a wrong
                                ' colour rejects the drop instead of letting the scan try another
                                ' triangle.
                                If couleur = 1 Or couleur = 4 Then '— si cette couleur correspond à la couleur du triangle à ajusté(1 = droite;2=gauche;3=bas;4=les 3 sens

                                    ' Same key as couleur1, now used to fetch the neighbour's
                                    ' number rather than its colour.
                                    chiffre = ("coul") & Mid(triangle, 9, 12) & "d"
                                    chiffrage() 'on relève le nombre le triangle trouvé dans la case support	

                                    ' Copied at once into its own field, because later passes set
                                    ' chiffre again and call chiffrage again before the form is
                                    ' filled.
                                    chiffre2d = chiffred
                                    triangle10_3.Top = ctrl.Top 'on fait pivoter le triangle de 180 degrés en le déplaçant à droite
                                    triangle10_3.Left = (ctrl.Left + 30) 'on le remet à sa place de position du triangle identique avec 30 pixels d'écart à droite
                                    ' Disabling marks the piece as placed. The neighbour and
                                    ' overlap loops below only look at disabled controls, which is
                                    ' also why the overlap loop must exclude triangle10_3 by name.
                                    triangle10_3.Enabled = False 'on désactive le contrôle du triangle
                                    ' trg1 gates this attempt's second and third neighbour passes
                                    ' and its form, and it prevents the other two attempts from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: send the piece back to triangle10_2's
                                    ' position and stop, so no form opens and the counter is
                                    ' unchanged. Unlike the later rejections, Enabled is left as
                                    ' it is here.
                                    triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                    triangle10_3.Left = triangle10_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then 'on vérifie les présence de triangle avoisinant contre le triangle rouge sur 2 cases 
            ' Second neighbour for the first attempt: a placed triangle exactly 30 pixels to the
            ' right of the snapped piece, on the same row. Positions must match to the pixel here,
            ' which relies on the snap above having copied exact coordinates.
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    ' Same 183 names as the first scan. Each disabled one is compared with the
                    ' piece's new position.
                    triangle2 = ("triangle") & c & "_" & d


                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If Not ctrl2.Enabled Then

                                ' The g key is used because this neighbour touches the piece from
                                ' the right; colour 2 or 4 accepts it.
                                couleur1 = ("coul") & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()


                                ' Exact check. With the piece at Left 230, a control at Left 260
                                ' on the same Top qualifies, but one at 259 or 261 does not.
                                If triangle10_3.Left + 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = ("coul") & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()


                                        ' chiffre3g is shown against chiffre1d in the form's
                                        ' second pair.
                                        chiffre3g = chiffreg


                                        ' trd1 only decides whether the second pair is filled; the
                                        ' piece stays where it was snapped either way.
                                        trd1 = 1


                                    Else
                                        ' A mismatch here undoes the snap. The piece returns to
                                        ' triangle10_2's position and is re-enabled, because the
                                        ' first pass disabled it.
                                        triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                        triangle10_3.Left = triangle10_2.Left
                                        triangle10_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If




                            End If
                        End If
                    Next
                Next
            Next

        End If

        If trg1 = 1 Then 'on vérifie les présence de triangle avoisinant contre le triangle rouge sur 3 cases 
            ' Third neighbour for the first attempt: a placed triangle directly below, at the same
            ' Left and exactly 53 pixels lower. Example: a piece at Top 100, Left 230 needs a
            ' control at Top 153, Left 230.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = ("triangle") & f & "_" & g


                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If Not ctrl3.Enabled Then

                                ' The h key selects the lower neighbour's colour entry.
                                couleur1 = ("coul") & Mid(triangle3, 9, 12) & "h"


                                couleur_triangle()

                                If triangle10_3.Top + 53 = ctrl3.Top And triangle10_3.Left = ctrl3.Left Then
                                    ' Colour 3 or 4 accepts the neighbour below; any other value
                                    ' undoes the snap, as in the side check.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = ("coul") & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        ' chiffre4h is shown against chiffre1b in the third pair.
                                        ' The second attempt writes the same field.
                                        chiffre4h = chiffreh


                                        trh1 = 1
                                    Else
                                        triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                        triangle10_3.Left = triangle10_2.Left
                                        triangle10_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        'on regarde quels sont les triangles présent sur les cases des triangles verts pour permettre de recentrer le triangle rouge 

        For h = 1 To 61 ' on boucle sur la largeur de 1 à 61
            For i = 1 To 5 Step 2 'on boucle sur la hauteur de 1 à 5 cases sur 2

                ' Overlap check on names with an odd second index (triangleN_1, _3, _5), looking
                ' for a placed triangle at exactly the piece's coordinates. triangle10_3 itself is
                ' in this set (h = 10, i = 3) and is disabled after snapping, hence the name
                ' exclusion.
                triangle4 = ("triangle") & h & "_" & i


                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If Not ctrl4.Enabled Then

                            If triangle10_3.Top = ctrl4.Top And triangle10_3.Left = ctrl4.Left And ctrl4.Name <> "triangle10_3" Then


                                ' Landing on another piece cancels the whole drop before any form
                                ' or counter update. The piece is re-enabled and returned to
                                ' triangle10_2's position.
                                triangle10_3.Enabled = True
                                triangle10_3.Top = triangle10_2.Top
                                triangle10_3.Left = triangle10_2.Left
                                triangle10_3.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next
        Next


        'on fait le total des chiffres pour chaque triangle relevé pour valider le triangle
        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each kept first-attempt drop. Its
            ' fields are filled after Show.
            Dim calculerresultat As New calculseul
            calculerresultat.Show()
            ' operation chooses the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division.
            ' Any other value skips the number and sign fields of every pair.
            If operation = 1 Then

                ' Addition keeps a fixed order: the neighbour's number first, then this handler's
                ' fixed number.
                calculerresultat.chiffre1.Text = chiffre2d
                calculerresultat.chiffre2.Text = chiffre1g
                calculerresultat.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' The value that compares larger goes first. Example: chiffre2d 5 against
                ' chiffre1g 2 reads 5 - 2, while chiffre2d 1 reads 2 - 1.
                If chiffre2d > chiffre1g Then
                    calculerresultat.chiffre1.Text = chiffre2d
                    calculerresultat.chiffre2.Text = chiffre1g
                Else
                    calculerresultat.chiffre1.Text = chiffre1g
                    calculerresultat.chiffre2.Text = chiffre2d
                End If
                calculerresultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd is in [0, 1), so 2 * Rnd() + 1 lies in [1,
                ' 3) and Int gives 1 or 2 with equal odds; this decides which factor is written
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculerresultat.chiffre1.Text = chiffre2d
                    calculerresultat.chiffre2.Text = chiffre1g
                Else
                    calculerresultat.chiffre1.Text = chiffre1g
                    calculerresultat.chiffre2.Text = chiffre2d

                End If
                calculerresultat.signe1.Text = "x"
            ElseIf operation = 4 Then


                ' Division also puts the larger-comparing value first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calculerresultat.chiffre1.Text = chiffre2d
                    calculerresultat.chiffre2.Text = chiffre1g
                Else

                    calculerresultat.chiffre1.Text = chiffre1g
                    calculerresultat.chiffre2.Text = chiffre2d
                End If
                calculerresultat.signe1.Text = ":"
            End If

            ' The second and third pairs are filled only when their neighbour was found; otherwise
            ' they are blanked with "/" further down.
            If trd1 = 1 Then
                If operation = 1 Then

                    ' Second pair: the right-hand neighbour's g number against chiffre1d, with the
                    ' same ordering rules as the first pair.
                    calculerresultat.chiffre3.Text = chiffre3g
                    calculerresultat.chiffre4.Text = chiffre1d
                    calculerresultat.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculerresultat.chiffre3.Text = chiffre3g
                        calculerresultat.chiffre4.Text = chiffre1d
                    Else
                        calculerresultat.chiffre3.Text = chiffre1d
                        calculerresultat.chiffre4.Text = chiffre3g
                    End If
                    calculerresultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication pair draws its own order, so the three rows can differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculerresultat.chiffre3.Text = chiffre3g
                        calculerresultat.chiffre4.Text = chiffre1d
                    Else
                        calculerresultat.chiffre3.Text = chiffre1d
                        calculerresultat.chiffre4.Text = chiffre3g
                    End If
                    calculerresultat.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculerresultat.chiffre3.Text = chiffre3g
                        calculerresultat.chiffre4.Text = chiffre1d
                    Else

                        calculerresultat.chiffre3.Text = chiffre1d
                        calculerresultat.chiffre4.Text = chiffre3g
                    End If
                    calculerresultat.signe2.Text = ":"
                End If

            End If

            ' Third pair: the lower neighbour's number against chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    calculerresultat.chiffre5.Text = chiffre4h
                    calculerresultat.chiffre6.Text = chiffre1b
                    calculerresultat.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculerresultat.chiffre5.Text = chiffre4h
                        calculerresultat.chiffre6.Text = chiffre1b
                    Else
                        calculerresultat.chiffre5.Text = chiffre1b
                        calculerresultat.chiffre6.Text = chiffre4h
                    End If
                    calculerresultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculerresultat.chiffre5.Text = chiffre4h
                        calculerresultat.chiffre6.Text = chiffre1b
                    Else
                        calculerresultat.chiffre5.Text = chiffre1b
                        calculerresultat.chiffre6.Text = chiffre4h
                    End If
                    calculerresultat.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculerresultat.chiffre5.Text = chiffre4h
                        calculerresultat.chiffre6.Text = chiffre1b
                    Else
                        calculerresultat.chiffre5.Text = chiffre1b
                        calculerresultat.chiffre6.Text = chiffre4h
                    End If
                    calculerresultat.signe3.Text = ":"
                End If

            End If

            ' Missing second neighbour: its numbers and result box show "/", and the box is
            ' disabled so it cannot take input.
            If trd1 = 0 Then
                calculerresultat.chiffre3.Text = "/"
                calculerresultat.chiffre4.Text = "/"
                calculerresultat.resultat2.Text = "/"
                calculerresultat.resultat2.Enabled = False
            End If
            ' Same blanking for a missing third neighbour.
            If trh1 = 0 Then
                calculerresultat.chiffre5.Text = "/"
                calculerresultat.chiffre6.Text = "/"
                calculerresultat.resultat3.Text = "/"
                calculerresultat.resultat3.Enabled = False
            End If

            ' With only the first pair present, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculerresultat.total.Text = "/"
                calculerresultat.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the labels of each filled pair get nombrechiffre and " x"
            ' as a prefix, so nombrechiffre 3 gives "3 x". Labels of missing pairs are left alone.
            If chiffremultiple = 1 Then
                calculerresultat.m1.Text = nombrechiffre & " x"
                calculerresultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculerresultat.m3.Text = nombrechiffre & " x"
                    calculerresultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculerresultat.m5.Text = nombrechiffre & " x"
                    calculerresultat.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If

        ' Second attempt, run only when the first did not snap. It is the same scan, but the piece
        ' goes 30 pixels left of a placed triangle and the g key is checked.
        If trg1 = 0 Then


            For a = 1 To 61 'sinon on passe a l'autre sens
                For b = 2 To 6 Step 2
                    triangle = ("triangle") & a & "_" & b


                    For Each ctrl In panel1.Controls ' on vérifie les présence de triangle avoisinant contre le triangle rouge sur 1 cases 
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then ' si le triangle trouvé est inactif et si son top est inférieur au top de la case 1 -pixel d'un triangle 

                                couleur1 = ("coul") & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The tolerance box is now centred 30 pixels left of the found
                                ' control. For a control at Left 200, the piece must be dropped
                                ' between Left 160 and 180 and within 10 pixels of its Top.
                                If triangle10_3.Top - ctrl.Top <= 10 And triangle10_3.Top - ctrl.Top >= -10 And triangle10_3.Left - (ctrl.Left - 30) <= 10 And triangle10_3.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = ("coul") & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g is the first pair's neighbour number for this
                                        ' attempt and is shown against chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle10_3.Top = ctrl.Top 'on fait pivoter le triangle de 180 degrés en le déplaçant à gauche
                                        triangle10_3.Left = (ctrl.Left - 30) 'on le remet à sa place de position du triangle identique avec 30 pixels d'écart à gauche
                                        triangle10_3.Enabled = False 'on désactive le contrôle du triangle
                                        trg2 = 1
                                        ' gauche is set to 1 here and is never reset in this
                                        ' handler.
                                        gauche = 1

                                    Else
                                        triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                        triangle10_3.Left = triangle10_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Second neighbour for the second attempt: a placed triangle exactly 30 pixels further
            ' left on the same row, read with the d key, and accepted on colour 1 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle") & c & "_" & d

                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = ("coul") & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    ' Exact match. A piece snapped to Left 170 needs a control at
                                    ' Left 140 with the same Top.
                                    If triangle10_3.Left - 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = ("coul") & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds the second pair against chiffre1g.
                                            chiffre3d = chiffred


                                            trd2 = 1


                                        Else
                                            ' As in the first attempt, a mismatch undoes the snap
                                            ' and re-enables the piece.
                                            triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If
            If trg2 = 1 Then 'on vérifie les présence de triangle avoisinant contre le triangle rouge sur 3 cases 
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = ("triangle") & f & "_" & g

                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then

                                    couleur1 = ("coul") & Mid(triangle3, 9, 12) & "h"


                                    couleur_triangle()


                                    ' Same lower-neighbour test as in the first attempt: same
                                    ' Left, exactly Top + 53, colour 3 or 4, with the number
                                    ' stored in chiffre4h.
                                    If triangle10_3.Top + 53 = ctrl3.Top And triangle10_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = ("coul") & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh


                                            trh2 = 1


                                        Else
                                            triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If



            'on regarde quels sont les triangles présent sur les cases des triangles verts pour permettre de recentrer le triangle rouge 

            For h = 1 To 61 ' on boucle sur la largeur de 1 à 61
                For i = 1 To 5 Step 2 'on boucle sur la hauteur de 1 à 5 cases sur 2

                    triangle4 = ("triangle") & h & "_" & i


                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then

                                ' Same overlap rule as after the first attempt. A hit discards the
                                ' second attempt's snap before its form is shown.
                                If triangle10_3.Top = ctrl4.Top And triangle10_3.Left = ctrl4.Left And ctrl4.Name <> "triangle10_3" Then

                                    triangle10_3.Enabled = True
                                    triangle10_3.Top = triangle10_2.Top
                                    triangle10_3.Left = triangle10_2.Left
                                    triangle10_3.Enabled = True
                                    Exit Sub


                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Second attempt's form. The pairs are chiffre2g against chiffre1d, then chiffre3d
            ' against chiffre1g, then chiffre4h against chiffre1b, with the same sign, ordering
            ' and blanking rules as the first form.
            If trg2 = 1 Then


                Dim calculerresultat2 As New calculseul
                calculerresultat2.Show()
                If operation = 1 Then

                    calculerresultat2.chiffre1.Text = chiffre2g
                    calculerresultat2.chiffre2.Text = chiffre1d
                    calculerresultat2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The value that compares larger goes first, e.g. chiffre2g 6 against
                    ' chiffre1d 3 reads 6 - 3.
                    If chiffre2g > chiffre1d Then
                        calculerresultat2.chiffre1.Text = chiffre2g
                        calculerresultat2.chiffre2.Text = chiffre1d
                    Else
                        calculerresultat2.chiffre1.Text = chiffre1d
                        calculerresultat2.chiffre2.Text = chiffre2g
                    End If
                    calculerresultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Coin flip between 1 and 2 decides the order of the factors, as in the first
                    ' form.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculerresultat2.chiffre1.Text = chiffre2g
                        calculerresultat2.chiffre2.Text = chiffre1d
                    Else
                        calculerresultat2.chiffre1.Text = chiffre1d
                        calculerresultat2.chiffre2.Text = chiffre2g

                    End If
                    calculerresultat2.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                        calculerresultat2.chiffre1.Text = chiffre2g
                        calculerresultat2.chiffre2.Text = chiffre1d
                    Else

                        calculerresultat2.chiffre1.Text = chiffre1d
                        calculerresultat2.chiffre2.Text = chiffre2g
                    End If
                    calculerresultat2.signe1.Text = ":"
                End If

                ' Second pair only when trd2 was set by the left-neighbour pass.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculerresultat2.chiffre3.Text = chiffre3d
                        calculerresultat2.chiffre4.Text = chiffre1g
                        calculerresultat2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculerresultat2.chiffre3.Text = chiffre3d
                            calculerresultat2.chiffre4.Text = chiffre1g
                        Else
                            calculerresultat2.chiffre3.Text = chiffre1g
                            calculerresultat2.chiffre4.Text = chiffre3d
                        End If
                        calculerresultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculerresultat2.chiffre3.Text = chiffre3d
                            calculerresultat2.chiffre4.Text = chiffre1g
                        Else
                            calculerresultat2.chiffre3.Text = chiffre1g
                            calculerresultat2.chiffre4.Text = chiffre3d

                        End If
                        calculerresultat2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculerresultat2.chiffre3.Text = chiffre3d
                            calculerresultat2.chiffre4.Text = chiffre1g
                        Else

                            calculerresultat2.chiffre3.Text = chiffre1g
                            calculerresultat2.chiffre4.Text = chiffre3d
                        End If
                        calculerresultat2.signe2.Text = ":"
                    End If

                End If

                ' Third pair only when trh2 was set by the lower-neighbour pass.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calculerresultat2.chiffre5.Text = chiffre4h
                        calculerresultat2.chiffre6.Text = chiffre1b
                        calculerresultat2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculerresultat2.chiffre5.Text = chiffre4h
                            calculerresultat2.chiffre6.Text = chiffre1b
                        Else
                            calculerresultat2.chiffre5.Text = chiffre1b
                            calculerresultat2.chiffre6.Text = chiffre4h
                        End If
                        calculerresultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculerresultat2.chiffre5.Text = chiffre4h
                            calculerresultat2.chiffre6.Text = chiffre1b
                        Else
                            calculerresultat2.chiffre5.Text = chiffre1b
                            calculerresultat2.chiffre6.Text = chiffre4h
                        End If
                        calculerresultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculerresultat2.chiffre5.Text = chiffre4h
                            calculerresultat2.chiffre6.Text = chiffre1b
                        Else
                            calculerresultat2.chiffre5.Text = chiffre1b
                            calculerresultat2.chiffre6.Text = chiffre4h
                        End If
                        calculerresultat2.signe3.Text = ":"
                    End If

                End If

                ' Blanking for missing neighbours mirrors the first form, using trd2 and trh2.
                If trd2 = 0 Then
                    calculerresultat2.chiffre3.Text = "/"
                    calculerresultat2.chiffre4.Text = "/"
                    calculerresultat2.resultat2.Text = "/"
                    calculerresultat2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculerresultat2.chiffre5.Text = "/"
                    calculerresultat2.chiffre6.Text = "/"
                    calculerresultat2.resultat3.Text = "/"
                    calculerresultat2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculerresultat2.total.Text = "/"
                    calculerresultat2.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as the first form, keyed on this
                ' attempt's flags.
                If chiffremultiple = 1 Then
                    calculerresultat2.m1.Text = nombrechiffre & " x"
                    calculerresultat2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculerresultat2.m3.Text = nombrechiffre & " x"
                        calculerresultat2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculerresultat2.m5.Text = nombrechiffre & " x"
                        calculerresultat2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        'sinon on passe sur 4 cases avec localisation du triangle vert  de départ 

        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 'on cherche un triangle vertpour le triangle rouge sur 4 cases 
                For b = 2 To 6 Step 2

                    triangle = ("triangle") & a & "_" & b

                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then ' si le triangle trouvé est inactif et si son top est inférieur au top de la case 1 -pixel d'un triangle 

                                ' Third attempt, run only when neither side placement snapped. The
                                ' piece goes on top of a found triangle, so the h key and colour 3
                                ' or 4 are checked.
                                couleur1 = ("coul") & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Tolerance around the spot 53 pixels above the control. Example:
                                ' control at Top 300, Left 200, piece dropped at Top 245, Left
                                ' 206. Then 245 - 300 + 53 = -2 and 206 - 200 = 6, both within
                                ' ±10, so the piece snaps to Top 247, Left 200.
                                If triangle10_3.Top - ctrl.Top + 53 <= 10 And triangle10_3.Top - ctrl.Top + 53 >= -10 And triangle10_3.Left - ctrl.Left <= 10 And triangle10_3.Left - ctrl.Left >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then 'si au dessus la case du triangle vert , il y le bon triangle alors c'est bon , 1 = droite;2=gauche;3=bas;4=les 3 sens

                                        chiffre = ("coul") & Mid(triangle, 9, 12) & "h"
                                        chiffrage()


                                        ' chiffre2h is this attempt's first-pair number and is
                                        ' shown against chiffre1b.
                                        chiffre2h = chiffreh

                                        ' Snap to exactly 53 pixels above, the same row step that
                                        ' the lower-neighbour checks use.
                                        triangle10_3.Top = (ctrl.Top - 53)
                                        triangle10_3.Left = ctrl.Left
                                        triangle10_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                        triangle10_3.Left = triangle10_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then ' on vérifie les présence de triangle avoisinant contre le triangle rouge sur 2 cases , son top étant décalé de 53 pixels 
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle") & c & "_" & d

                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = ("coul") & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' Left side check for the third attempt: a placed triangle
                                    ' exactly 30 pixels to the left, with d colour 1 or 4.
                                    If triangle10_3.Left - 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = ("coul") & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd3 = 1


                                        Else
                                            triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub


                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            If trg3 = 1 Then 'on vérifie les présence de triangle avoisinant contre le triangle rouge sur 3 cases , son top étant décalé de 53 pixels 
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = ("triangle") & f & "_" & g


                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then

                                    ' Right side check: a placed triangle exactly 30 pixels to the
                                    ' right, read with the g key.
                                    couleur1 = ("coul") & Mid(triangle3, 9, 12) & "g"


                                    couleur_triangle()

                                    If triangle10_3.Left + 30 = ctrl3.Left And triangle10_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = ("coul") & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            ' Both side passes of this attempt set trd3, which
                                            ' controls the form's second pair.
                                            trd3 = 1


                                        Else
                                            triangle10_3.Top = triangle10_2.Top 'on remet a l'identique
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If


            'on regarde quels sont les triangles présent sur les cases des triangles verts pour permettre de recentrer le triangle rouge 

            For h = 1 To 61 ' on boucle sur la largeur de 1 à 61
                For i = 1 To 5 Step 2 'on boucle sur la hauteur de 1 à 5 cases sur 2

                    triangle4 = ("triangle") & h & "_" & i


                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then

                                ' Overlap rule again, now for the third attempt's snap.
                                If triangle10_3.Top = ctrl4.Top And triangle10_3.Left = ctrl4.Left And ctrl4.Name <> "triangle10_3" Then

                                    triangle10_3.Enabled = True
                                    triangle10_3.Top = triangle10_2.Top
                                    triangle10_3.Left = triangle10_2.Left
                                    triangle10_3.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            'on fait le total des chiffres pour chaque triangle relevé pour valider le triangle
            If trg3 = 1 Then

                ' Third attempt's form. The first pair is chiffre2h against chiffre1b, the second
                ' chiffre3d against chiffre1g when trd3 is 1, and the third chiffre4h against
                ' chiffre1b when trh3 is 1.
                Dim calculerresultat3 As New calculseul
                calculerresultat3.Show()
                If operation = 1 Then

                    calculerresultat3.chiffre1.Text = chiffre2h
                    calculerresultat3.chiffre2.Text = chiffre1b
                    calculerresultat3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculerresultat3.chiffre1.Text = chiffre2h
                        calculerresultat3.chiffre2.Text = chiffre1b
                    Else
                        calculerresultat3.chiffre1.Text = chiffre1b
                        calculerresultat3.chiffre2.Text = chiffre2h
                    End If
                    calculerresultat3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculerresultat3.chiffre1.Text = chiffre2h
                        calculerresultat3.chiffre2.Text = chiffre1b
                    Else
                        calculerresultat3.chiffre1.Text = chiffre1b
                        calculerresultat3.chiffre2.Text = chiffre2h
                    End If
                    calculerresultat3.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2h > chiffre1b Then
                        calculerresultat3.chiffre1.Text = chiffre2h
                        calculerresultat3.chiffre2.Text = chiffre1b
                    Else

                        calculerresultat3.chiffre1.Text = chiffre1b
                        calculerresultat3.chiffre2.Text = chiffre2h
                    End If
                    calculerresultat3.signe1.Text = ":"
                End If

                ' Second pair, with the same sign and ordering rules as the earlier forms.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculerresultat3.chiffre3.Text = chiffre3d
                        calculerresultat3.chiffre4.Text = chiffre1g
                        calculerresultat3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculerresultat3.chiffre3.Text = chiffre3d
                            calculerresultat3.chiffre4.Text = chiffre1g
                        Else
                            calculerresultat3.chiffre3.Text = chiffre1g
                            calculerresultat3.chiffre4.Text = chiffre3d
                        End If
                        calculerresultat3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculerresultat3.chiffre3.Text = chiffre3d
                            calculerresultat3.chiffre4.Text = chiffre1g
                        Else
                            calculerresultat3.chiffre3.Text = chiffre1g
                            calculerresultat3.chiffre4.Text = chiffre3d

                        End If
                        calculerresultat3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculerresultat3.chiffre3.Text = chiffre3d
                            calculerresultat3.chiffre4.Text = chiffre1g
                        Else

                            calculerresultat3.chiffre3.Text = chiffre1g
                            calculerresultat3.chiffre4.Text = chiffre3d
                        End If
                        calculerresultat3.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calculerresultat3.chiffre5.Text = chiffre4h
                        calculerresultat3.chiffre6.Text = chiffre1b
                        calculerresultat3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculerresultat3.chiffre5.Text = chiffre4h
                            calculerresultat3.chiffre6.Text = chiffre1b
                        Else
                            calculerresultat3.chiffre5.Text = chiffre1b
                            calculerresultat3.chiffre6.Text = chiffre4h
                        End If
                        calculerresultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculerresultat3.chiffre5.Text = chiffre4h
                            calculerresultat3.chiffre6.Text = chiffre1b
                        Else
                            calculerresultat3.chiffre5.Text = chiffre1b
                            calculerresultat3.chiffre6.Text = chiffre4h
                        End If
                        calculerresultat3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculerresultat3.chiffre5.Text = chiffre4h
                            calculerresultat3.chiffre6.Text = chiffre1b
                        Else
                            calculerresultat3.chiffre5.Text = chiffre1b
                            calculerresultat3.chiffre6.Text = chiffre4h
                        End If
                        calculerresultat3.signe3.Text = ":"
                    End If

                End If

                ' Blanking for missing pairs, using trd3 and trh3.
                If trd3 = 0 Then
                    calculerresultat3.chiffre3.Text = "/"
                    calculerresultat3.chiffre4.Text = "/"
                    calculerresultat3.resultat2.Text = "/"
                    calculerresultat3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculerresultat3.chiffre5.Text = "/"
                    calculerresultat3.chiffre6.Text = "/"
                    calculerresultat3.resultat3.Text = "/"
                    calculerresultat3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculerresultat3.total.Text = "/"
                    calculerresultat3.total.Enabled = False
                End If
                ' Multiplier labels, using this attempt's flags.
                If chiffremultiple = 1 Then
                    calculerresultat3.m1.Text = nombrechiffre & " x"
                    calculerresultat3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculerresultat3.m3.Text = nombrechiffre & " x"
                        calculerresultat3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculerresultat3.m5.Text = nombrechiffre & " x"
                        calculerresultat3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Reached only by drops that kept their snap, since every rejection above exits earlier. A
        ' refused drop never increments compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' le compteur de triangle gerer par l'autre page .....

            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running count; the number is converted to text on assignment.
            compteur.Text = compteurtriangle

        End If

        ' petit reset quand tout ce passe bien 

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No attempt found a triangle within tolerance, so the piece goes back to
            ' triangle10_2's position. Enabled is untouched, since this path never disabled the
            ' piece.
            triangle10_3.Top = triangle10_2.Top
            triangle10_3.Left = triangle10_2.Left

        End If

    End Sub

End Class
