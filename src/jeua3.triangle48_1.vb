Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    'te met la bonne piece bonne couleur sur le triangle
    Private Sub triangle48_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_1.MouseUpEvent

        ' A right click swaps to triangle48_2, the other orientation of the same tile. The rest of
        ' the handler does not run on triangle48_1 afterwards.
        If e.button = 2 Then 'Right-click
            triangle48_1.Visible = False
            triangle48_2.Visible = True
            triangle48_2.BringToFront()
            Exit Sub
        End If
        ' A left release only clears the drag flag. Snapping and checking below run for any button
        ' but the right one.
        If e.button = 1 Then 'Left-click
            _mouseDown = False
        End If

        ' All row flags are cleared on every release. Values left over from an earlier drop would
        ' otherwise open a window or bump the counter for a drop that matched nothing.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge numbers: left, right and bottom. Each one is paired with
        ' the number on the neighbour edge it touches in the windows below.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 4

        ' le triangle déplacé va sur l'axe 1
        ' on cherche quel triangle est sur la case de l'axe 1
        For a = 1 To 61
            ' Only names with suffix 2, 4 or 6 are tried as anchors or neighbours. Suffixes 1, 3
            ' and 5, which include triangle48_1 itself, are only scanned in the overlap check
            ' further down.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then 'test si c'est le bons triangle dans la grille
                        ' A board tile counts only when it is disabled, which marks it as placed,
                        ' and when it lies above socle1 by at least one tile height. Tiles still
                        ' waiting near the base are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'test si la case est occupée
                            ' Mid from character 9 keeps what follows the eight letters of
                            ' "triangle". For example, "triangle12_4" gives "12_4", so couleur1
                            ' becomes "coul12_4d", the right edge of that board tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snaps when the drop lands within 10 pixels of the spot 30 to the
                            ' right of the anchor on both axes. For example, an anchor at Left
                            ' 100, Top 200 and a drop at Left 137, Top 195 give 7 and -5, so the
                            ' tile snaps to Left 130, Top 200.
                            If triangle48_1.Top - ctrl.Top <= 10 And triangle48_1.Top - ctrl.Top >= -10 And triangle48_1.Left - (ctrl.Left + 30) <= 10 And triangle48_1.Left - (ctrl.Left + 30) >= -10 Then 'test si le bas du nouveau triangle est au niveau du triangle sur la case 
                                ' Any colour from 1 to 4 on the anchor's right edge is accepted.
                                ' Any other value sends the tile back to triangle48_2's position
                                ' and ends the handler before any flag is set.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'Il reste une piece à la droite du triangle qu'il y a sur l'axe1
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates. The exact-match neighbour
                                    ' tests below depend on this.
                                    triangle48_1.Top = ctrl.Top
                                    triangle48_1.Left = ctrl.Left + 30
                                    ' Disabled is the "placed" marker that every occupancy test in
                                    ' this handler reads.
                                    triangle48_1.Enabled = False 'si le triangle est dans le bon sens alors il se met sur la case qui a la bonne couleur et on distnuye le chiffre multi
                                    trg1 = 1 'si le triangle est en place, la ligne de gauche est validé

                                Else
                                    ' This sends the tile back to triangle48_2's position, the
                                    ' same place used by every rejection in this handler.
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left 'si le triangle est à l'envers il ne bouge pas, il revient à sa place initiale
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Once snapped, this looks for a second placed tile exactly 30 to the right, whose left
        ' edge would touch this tile. Only colours 3 or 4 are accepted there. Any other colour
        ' sends the tile back.
        If trg1 = 1 Then ' ligne de gauche validé on change de ligne
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then 'test si c'est le bons triangle dans la grille
                            If ctrl2.Enabled = False Then 'test si la case est occupé
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact comparison with no tolerance. It works only
                                ' because the snap above set Top and Left to the anchor's exact
                                ' coordinates.
                                If triangle48_1.Left + 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then 'test si c'est le bon triangle déplacé qui est sur la case 
                                    If couleur = 3 Or couleur = 4 Then 'Il reste une piece à la gauche du triangle qu'il y a sur l'axe1
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1 'si le triangle est dans la bonne case alors la ligne de droite est validé
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        ' The snap disabled the tile, so it must be enabled again
                                        ' here. Otherwise the tile would go back to its start but
                                        ' stay marked as placed, and later occupancy tests would
                                        ' count it.
                                        triangle48_1.Enabled = True 'si le triangle est mal placé (à l'envers par exemple)alors il revient à sa place initiale
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' This looks for a placed tile exactly 53 below. Its top edge must have colour 1 or 4. A
        ' mismatch sends the tile back and re-enables it.
        If trg1 = 1 Then 'si la ligne de gauche est validé, alors on change encore de ligne 
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then 'test si c'est le bons triangle dans la grille
                            If ctrl3.Enabled = False Then 'test si la case est occupé
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical step between a tile and the one below it is 53 in
                                ' Top. The horizontal step is 30 in Left.
                                If triangle48_1.Top + 53 = ctrl3.Top And triangle48_1.Left = ctrl3.Left Then 'test si c'est le bon triangle déplacé qui est sur la case 
                                    If couleur = 1 Or couleur = 4 Then 'Il reste une piece à la droite du triangle qu'il y a sur l'axe1
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1 'si le triangle est dans la bonne case alors la ligne de droite est validé
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        triangle48_1.Enabled = True 'si le triangle est mal placé (à l'envers par exemple)alors il revient à sa place initiale
                                        ' Leaving here skips the window and the counter, but
                                        ' chiffre values read earlier in this drop stay set.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' This overlap check runs before any window opens. A drop onto a cell already held by an
        ' odd-suffix tile is sent back with no window and no count.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then 'test si c'est le bons triangle dans la grille
                        If ctrl4.Enabled = False Then 'test si la case est occupé
                            ' The name test stops triangle48_1 from matching itself: its own
                            ' suffix is odd, it is already disabled after snapping, and it sits
                            ' exactly at its own position. Without the test every good drop would
                            ' be rejected here.
                            If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then 'test si c'est le bon triangle déplacé qui est sur la case mais si le triangle est en face le triangle48_1 il ne sera pas soudé
                                triangle48_1.Enabled = True
                                triangle48_1.Top = triangle48_2.Top
                                triangle48_1.Left = triangle48_2.Left 'si le triangle est à l'envers il ne bouge pas, il revient à sa place initiale
                                triangle48_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        If trg1 = 1 Then 'Si la ligne de gauche est remplie

            ' A new calculseul window opens, and Show does not wait for it to close. Every good
            ' drop opens its own window.
            Dim calculu As New calculseul() ' on ouvre la page rn solo
            calculu.Show()
            If operation = 1 Then
                ' First row: the anchor's right edge, chiffre2d, paired with this tile's left
                ' edge, chiffre1g.
                calculu.chiffre1.Text = chiffre2d
                calculu.chiffre2.Text = chiffre1g
                calculu.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger number is written first, so the child never gets a
                ' negative result. For example, 5 and 2 show "5 - 2", and 1 and 2 show "2 - 1".
                ' With equal values the tile's own number comes first, and the display looks the
                ' same.
                If chiffre2d > chiffre1g Then
                    calculu.chiffre1.Text = chiffre2d
                    calculu.chiffre2.Text = chiffre1g
                Else
                    calculu.chiffre1.Text = chiffre1g
                    calculu.chiffre2.Text = chiffre2d
                End If

                calculu.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator before each draw. Each of the three rows draws
                ' its own factor order.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so mul is always 1 or 2.
                ' Each order of the two factors comes up about half the time.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculu.chiffre1.Text = chiffre2d
                    calculu.chiffre2.Text = chiffre1g
                Else
                    calculu.chiffre1.Text = chiffre1g
                    calculu.chiffre2.Text = chiffre2d
                End If

                calculu.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so the quotient is at least 1.
                If chiffre2d > chiffre1g Then
                    calculu.chiffre1.Text = chiffre2d
                    calculu.chiffre2.Text = chiffre1g
                Else
                    calculu.chiffre1.Text = chiffre1g
                    calculu.chiffre2.Text = chiffre2d
                End If

                calculu.signe1.Text = ":"
            End If

            If trd1 = 1 Then ' si la ligne du centre est validé alors pour la case du centre c'est ici qu'on détermine le calcul
                If operation = 1 Then
                    ' Second row: the right-hand neighbour's left edge paired with this tile's
                    ' right edge.
                    calculu.chiffre3.Text = chiffre3g
                    calculu.chiffre4.Text = chiffre1d
                    calculu.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculu.chiffre3.Text = chiffre3g
                        calculu.chiffre4.Text = chiffre1d
                    Else
                        calculu.chiffre3.Text = chiffre1d
                        calculu.chiffre4.Text = chiffre3g
                    End If

                    calculu.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculu.chiffre3.Text = chiffre3g
                        calculu.chiffre4.Text = chiffre1d
                    Else
                        calculu.chiffre3.Text = chiffre1d
                        calculu.chiffre4.Text = chiffre3g
                    End If

                    calculu.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculu.chiffre3.Text = chiffre3g
                        calculu.chiffre4.Text = chiffre1d
                    Else
                        calculu.chiffre3.Text = chiffre1d
                        calculu.chiffre4.Text = chiffre3g
                    End If

                    calculu.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then  'Si la ligne du droite est validé, on determine la dernière case (le resultat)
                If operation = 1 Then
                    ' Third row: the lower neighbour's top edge paired with this tile's bottom
                    ' edge.
                    calculu.chiffre5.Text = chiffre4h
                    calculu.chiffre6.Text = chiffre1b
                    calculu.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculu.chiffre5.Text = chiffre4h
                        calculu.chiffre6.Text = chiffre1b
                    Else
                        calculu.chiffre5.Text = chiffre1b
                        calculu.chiffre6.Text = chiffre4h
                    End If

                    calculu.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculu.chiffre5.Text = chiffre4h
                        calculu.chiffre6.Text = chiffre1b
                    Else
                        calculu.chiffre5.Text = chiffre1b
                        calculu.chiffre6.Text = chiffre4h
                    End If

                    calculu.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculu.chiffre5.Text = chiffre4h
                        calculu.chiffre6.Text = chiffre1b
                    Else
                        calculu.chiffre5.Text = chiffre1b
                        calculu.chiffre6.Text = chiffre4h
                    End If

                    calculu.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in place of its numbers and result. The result box
            ' is disabled so nothing can be typed into it.
            If trd1 = 0 Then 'si l'opération du centre n'est pas fini le signe et la deuxième case deviennt un /
                calculu.chiffre3.Text = "/"
                calculu.chiffre4.Text = "/"
                calculu.resultat2.Text = "/"
                calculu.resultat2.Enabled = False
            End If

            If trh1 = 0 Then 'si l'opération du droite n'est pas fini le singe et la deuxième case deviennt un /
                calculu.chiffre5.Text = "/"
                calculu.chiffre6.Text = "/"
                calculu.resultat3.Text = "/"
                calculu.resultat3.Enabled = False
            End If

            ' The total is blanked only when both extra rows are missing. With one extra row it
            ' stays available.
            If trd1 = 0 And trh1 = 0 Then 'Si ni le centre et le droite n'est fini alors le total n'apparait pas est renvoie un /
                calculu.total.Text = "/"
                calculu.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each number shown gets the multiplier nombrechiffre as a
            ' prefix. Only rows that were filled get these labels.
            If chiffremultiple = 1 Then
                calculu.m1.Text = nombrechiffre & " x"
                calculu.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculu.m3.Text = nombrechiffre & " x"
                    calculu.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculu.m5.Text = nombrechiffre & " x"
                    calculu.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If



        ' This phase runs only if the right-of-anchor phase did not snap, and the next one only if
        ' neither did. So at most one calculation window opens for each drop.
        If trg1 = 0 Then 'si la ligne de gauche n'est pas validé on doit la remplir avec le nouveau triangle
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'test si c'est le bons triangle dans la grille
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'test si la case est occupé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the mirror of the first phase: the tile is dropped to
                                ' the left of an anchor, within 10 of the anchor's Left minus 30.
                                ' The anchor's left edge must have colour 3 or 4.
                                If triangle48_1.Top - ctrl.Top <= 10 And triangle48_1.Top - ctrl.Top >= -10 And triangle48_1.Left - (ctrl.Left - 30) <= 10 And triangle48_1.Left - (ctrl.Left - 30) >= -10 Then 'test si le bas du nouveau triangle est au niveau du triangle sur la case 
                                    If couleur = 3 Or couleur = 4 Then 'Il reste une piece à la gauche du triangle qu'il y a sur l'axe1
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_1.Top = ctrl.Top
                                        triangle48_1.Left = ctrl.Left - 30
                                        triangle48_1.Enabled = False  'si le triangle est dans le bon sens alors il se met sur la case qui a la bonne couleur et on distnuye le chiffre multi
                                        trg2 = 1 'si le triangle est en place, la ligne de gauche est validé
                                        ' gauche is set to 1 only in this phase.
                                        gauche = 1

                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left 'si le triangle est à l'envers il ne bouge pas, il revient à sa place initiale
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            If trg2 = 1 Then 'si la ligne de gauche est validé, alors on change encore de ligne 
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then 'test si c'est le bons triangle dans la grille
                                If ctrl2.Enabled = False Then 'test si la case est occupé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The extra side neighbour here is exactly 30 to the left. Its
                                    ' right edge accepts any colour from 1 to 4.
                                    If triangle48_1.Left - 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then 'test si c'est le bon triangle déplacé qui est sur la case 
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'Il reste une piece à la droite du triangle qu'il y a sur l'axe1
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1 'si le triangle est dans la bonne case alors la ligne de droite est validé
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True 'si le triangle est mal placé (à l'envers par exemple)alors il revient à sa place initiale
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            If trg2 = 1 Then 'si la ligne de gauche est validé, alors on change encore de ligne 
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'test si c'est le bons triangle dans la grille
                                If ctrl3.Enabled = False Then 'test si la case est occupé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle48_1.Top + 53 = ctrl3.Top And triangle48_1.Left = ctrl3.Left Then 'test si c'est le bon triangle déplacé qui est sur la case 
                                        If couleur = 1 Or couleur = 4 Then 'Il reste une piece à la droite du triangle qu'il y a sur l'axe1
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1 'si le triangle est dans la bonne case alors la ligne de droite est validé
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True 'si le triangle est mal placé (à l'envers par exemple)alors il revient à sa place initiale
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' This is the same overlap check as in the first phase. It runs again because the tile
            ' has just been snapped to a new spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'test si c'est le bons triangle dans la grille
                            If ctrl4.Enabled = False Then 'test si la case est occupé
                                If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then 'test si c'est le bon triangle déplacé qui est sur la case mais si le triangle est en face le triangle48_1 il ne sera pas soudé
                                    triangle48_1.Enabled = True
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left 'si le triangle est à l'envers il ne bouge pas, il revient à sa place initiale
                                    triangle48_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            If trg2 = 1 Then 'Si la ligne de gauche est remplie

                Dim calculd As New calculseul() ' on ouvre la page rn solo
                calculd.Show()
                If operation = 1 Then
                    ' First row: the anchor's left edge, chiffre2g, paired with this tile's right
                    ' edge, chiffre1d.
                    calculd.chiffre1.Text = chiffre2g
                    calculd.chiffre2.Text = chiffre1d
                    calculd.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If

                    calculd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If

                    calculd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If

                    calculd.signe1.Text = ":"
                End If

                If trd2 = 1 Then ' si la ligne du centre est validé alors pour la case du centre c'est ici qu'on détermine le calcul
                    If operation = 1 Then
                        ' Second row: the left-hand neighbour's right edge paired with this tile's
                        ' left edge.
                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If

                        calculd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If

                        calculd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If

                        calculd.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then 'Si la ligne du droite est validé, on determine la dernière case (le resultat)
                    If operation = 1 Then
                        calculd.chiffre5.Text = chiffre4h
                        calculd.chiffre6.Text = chiffre1b
                        calculd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If

                        calculd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If

                        calculd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculd.chiffre5.Text = chiffre4h
                            calculd.chiffre6.Text = chiffre1b
                        Else
                            calculd.chiffre5.Text = chiffre1b
                            calculd.chiffre6.Text = chiffre4h
                        End If

                        calculd.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then 'si l'opération du centre n'est pas fini le signe et la deuxième case deviennt un /
                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If

                If trh2 = 0 Then 'si l'opération du droite n'est pas fini le singe et la deuxième case deviennt un /
                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then 'Si ni le centre et le droite n'est fini alors le total n'apparait pas est renvoie un /
                    calculd.total.Text = "/"
                    calculd.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Last phase: the anchor sits below the new tile. Its top edge must have colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then 'si la ligne de gauche n'est pas validé on doit la remplir avec le nouveau triangle
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'test si c'est le bons triangle dans la grille
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'test si la case est occupé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The anchor here lies below the new tile. The test is whether the
                                ' tile's Top is within 10 of the anchor's Top minus 53. For
                                ' example, an anchor at Top 300 accepts drops with Top from 237 to
                                ' 257, and the tile snaps to 247.
                                If triangle48_1.Top - ctrl.Top + 53 <= 10 And triangle48_1.Top - ctrl.Top + 53 >= -10 And triangle48_1.Left - ctrl.Left <= 10 And triangle48_1.Left - ctrl.Left >= -10 Then 'test si le bas du nouveau triangle est au niveau du triangle sur la case 
                                    If couleur = 1 Or couleur = 4 Then 'Il reste une piece à la gauche du triangle qu'il y a sur l'axe1
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle48_1.Top = ctrl.Top - 53
                                        triangle48_1.Left = ctrl.Left
                                        triangle48_1.Enabled = False  'si le triangle est dans le bon sens alors il se met sur la case qui a la bonne couleur et on distnuye le chiffre multi
                                        trg3 = 1 'si le triangle est en place, la ligne de gauche est validé
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left 'si le triangle est à l'envers il ne bouge pas, il revient à sa place initiale
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            If trg3 = 1 Then 'si la ligne de gauche est validé, alors on change encore de ligne 
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then 'test si c'est le bons triangle dans la grille
                                If ctrl2.Enabled = False Then 'test si la case est occupé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A neighbour exactly 30 to the left is checked on its right
                                    ' edge. A match sets trd3.
                                    If triangle48_1.Left - 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then 'test si c'est le bon triangle déplacé qui est sur la case 
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'Il reste une piece à la droite du triangle qu'il y a sur l'axe1
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1 'si le triangle est dans la bonne case alors la ligne de droite est validé
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True 'si le triangle est mal placé (à l'envers par exemple)alors il revient à sa place initiale
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            If trg3 = 1 Then 'si la ligne de gauche est validé, alors on change encore de ligne 
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'test si c'est le bons triangle dans la grille
                                If ctrl3.Enabled = False Then 'test si la case est occupé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A neighbour exactly 30 to the right is checked on its left
                                    ' edge. A match also sets trd3, so trd3 cannot tell which side
                                    ' was found.
                                    If triangle48_1.Left + 30 = ctrl3.Left And triangle48_1.Top = ctrl3.Top Then 'test si c'est le bon triangle déplacé qui est sur la case 
                                        If couleur = 3 Or couleur = 4 Then 'Il reste une piece à la droite du triangle qu'il y a sur l'axe1
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1 'si le triangle est dans la bonne case alors la ligne de droite est validé
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True 'si le triangle est mal placé (à l'envers par exemple)alors il revient à sa place initiale
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' This overlap check runs after the snap above, so the tile's new spot is tested
            ' against odd-suffix tiles.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'test si c'est le bons triangle dans la grille
                            If ctrl4.Enabled = False Then 'test si la case est occupé
                                If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then 'test si c'est le bon triangle déplacé qui est sur la case mais si le triangle est en face le triangle48_1 il ne sera pas soudé
                                    triangle48_1.Enabled = True
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left 'si le triangle est à l'envers il ne bouge pas, il revient à sa place initiale
                                    triangle48_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            If trg3 = 1 Then 'Si la ligne de gauche est remplie

                Dim calculh As New calculseul() ' on ouvre la page rn solo
                calculh.Show()
                If operation = 1 Then
                    ' First row: the anchor's top edge, chiffre2h, paired with this tile's bottom
                    ' edge, chiffre1b.
                    calculh.chiffre1.Text = chiffre2h
                    calculh.chiffre2.Text = chiffre1b
                    calculh.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If

                    calculh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If

                    calculh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculh.chiffre1.Text = chiffre2h
                        calculh.chiffre2.Text = chiffre1b
                    Else
                        calculh.chiffre1.Text = chiffre1b
                        calculh.chiffre2.Text = chiffre2h
                    End If

                    calculh.signe1.Text = ":"
                End If

                If trd3 = 1 Then ' si la ligne du centre est validé alors pour la case du centre c'est ici qu'on détermine le calcul
                    If operation = 1 Then
                        calculh.chiffre3.Text = chiffre3d
                        calculh.chiffre4.Text = chiffre1g
                        calculh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If

                        calculh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If

                        calculh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculh.chiffre3.Text = chiffre3d
                            calculh.chiffre4.Text = chiffre1g
                        Else
                            calculh.chiffre3.Text = chiffre1g
                            calculh.chiffre4.Text = chiffre3d
                        End If

                        calculh.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then  'Si la ligne du droite est validé, on determine la dernière case (le resultat)
                    If operation = 1 Then
                        calculh.chiffre5.Text = chiffre4h
                        calculh.chiffre6.Text = chiffre1b
                        calculh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If

                        calculh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If

                        calculh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculh.chiffre5.Text = chiffre4h
                            calculh.chiffre6.Text = chiffre1b
                        Else
                            calculh.chiffre5.Text = chiffre1b
                            calculh.chiffre6.Text = chiffre4h
                        End If

                        calculh.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then 'si l'opération du centre n'est pas fini le signe et la deuxième case deviennt un /
                    calculh.chiffre3.Text = "/"
                    calculh.chiffre4.Text = "/"
                    calculh.resultat2.Text = "/"
                    calculh.resultat2.Enabled = False
                End If

                If trh3 = 0 Then 'si l'opération du droite n'est pas fini le singe et la deuxième case deviennt un /
                    calculh.chiffre5.Text = "/"
                    calculh.chiffre6.Text = "/"
                    calculh.resultat3.Text = "/"
                    calculh.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then 'Si ni le centre et le droite n'est fini alors le total n'apparait pas est renvoie un /
                    calculh.total.Text = "/"
                    calculh.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculh.m1.Text = nombrechiffre & " x"
                    calculh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculh.m3.Text = nombrechiffre & " x"
                        calculh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculh.m5.Text = nombrechiffre & " x"
                        calculh.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Only a drop that snapped in some phase and passed every later check reaches this point.
        ' Every rejection leaves the handler earlier, so the counter counts tiles actually placed.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no phase snapped, the tile goes back to triangle48_2's position. Its Enabled state is
        ' left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_1.Top = triangle48_2.Top
            triangle48_1.Left = triangle48_2.Left
        End If

    End Sub 'fin triangle 48_1

End Class
