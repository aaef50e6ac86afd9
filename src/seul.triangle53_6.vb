' Places the triangle53_6 puzzle piece on Panel1 when a mouse button is released over it, and
' turns each valid placement into arithmetic exercises. A right release swaps it for triangle53_1.
' Any other release tries three placements in turn: beside a placed triangle on its left, beside
' one on its right, then under one, where a placed triangle is a disabled control with an odd
' second index. Once an anchor is found and the piece snapped, exact-position searches look for
' the two other neighbours; a side colour that is not allowed sends the piece back to
' triangle53_1's position and ends the handler. Side colours and values come from couleur_triangle
' and chiffrage through shared fields (couleur1 then couleur, chiffre then chiffreg, chiffred or
' chiffreb), so each name must be set before its call. A success opens a calculseul form with up
' to three value pairs and the sign picked by operation, starts Timer2 and increments
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub below leaves before the counter update at the end, so only a release that
    ''' keeps triangle53_6 in a placement increments compteurtriangle. The three placement branches
    ''' run in a fixed order, and each later one runs only while the earlier anchors (trg1, then
    ''' trg2) are still 0.
    ''' </summary>
    Private Sub triangle53_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_6.MouseUpEvent
        ' After a right-button release swaps in triangle53_1, execution stops here. The placement
        ' search below does not run for triangle53_6.
        If e.button = vbRightButton Then
            ' Only visibility and z-order change here and no coordinates are copied, so
            ' triangle53_1 shows at whatever Top and Left it already has; the rejection paths
            ' below move triangle53_6 onto those same coordinates.
            triangle53_6.Visible = False
            triangle53_1.Visible = True
            ' BringToFront puts triangle53_1 at the top of its container's z-order, so it is drawn
            ' over any triangle at the same spot.
            triangle53_1.BringToFront()
            Exit Sub
        End If

        If e.button = vbLeftButton Then
            ' Only a left release clears _mouseDown; a release of another button still runs the
            ' placement search below but leaves _mouseDown unchanged.
            _mouseDown = False
        End If
        ' These nine flags are shared fields, so they are zeroed on every release; a 1 left over
        ' from an earlier release would open a calculation or fill pairs that this drop never
        ' found. Index 1, 2 and 3 belong to the three placement branches, and g, d and h mark the
        ' anchor, the second pair and the third pair of each.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are triangle53_6's own side values: chiffre1g is paired with the right side of a
        ' neighbour on its left, chiffre1d with the left side of a neighbour on its right, and
        ' chiffre1h with the bottom side of a neighbour above.
        chiffre1g = 1 : chiffre1d = 4 : chiffre1h = 1


        'recherche pour le bord gauche: carré droit (milieu)
        'dans le cas invraisemblable où triangle53-6 est mit dans le bon carré 53 !!!

        For a = 1 To 61 Step 1
            ' Only the odd second indices 1, 3 and 5 are tried, so with a from 1 to 61 the loops
            ' build 183 names and compare each against every control in Panel1; even-indexed
            ' triangles are handled only by the overlap check further down.
            For b = 1 To 5 Step 2
                ' Example: a = 12 and b = 3 give the name triangle12_3.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a triangle already placed. The drop must
                        ' also lie higher than one triangle1_1 height above socle1: with
                        ' socle1.Top = 500 and a height of 53, any Top of 447 or more skips the
                        ' check.
                        If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the index part, so triangle12_3 gives "coul12_3d"; a length of 12
                            ' covers any suffix up to 61_5. The d suffix selects the placed
                            ' triangle's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read just after this call for the name put in couleur1,
                            ' so couleur1 must be set first.
                            couleur_triangle()
                            ' The drop counts as right of ctrl when it lies within 10 pixels both
                            ' ways of (ctrl.Left + 30, ctrl.Top). Example: ctrl at Left 200, Top
                            ' 100 and a drop at Left 236, Top 95 give differences of 6 and -5, so
                            ' the drop is accepted and snapped to 230, 100.
                            If (triangle53_6.Top - ctrl.Top <= 10 And triangle53_6.Top - ctrl.Top >= -10) And (triangle53_6.Left - (ctrl.Left + 30) <= 10 And triangle53_6.Left - (ctrl.Left + 30) >= -10) Then

                                ' The anchor's right side accepts colours 1 to 4. Any other value
                                ' sends the piece back and ends the handler, so branches 2 and 3
                                ' are not tried for this release.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffrage gets the same side name through chiffre, and for a
                                    ' d side its result is read from chiffred; chiffre must be set
                                    ' before the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d is the anchor's right-side value, which faces
                                    ' triangle53_6's chiffre1g in the first pair.
                                    chiffre2d = chiffred
                                    ' The snap to the exact offset matters because the neighbour
                                    ' searches that follow use exact equality on Left and Top, not
                                    ' the 10-pixel tolerance. Disabling the piece marks it as
                                    ' placed for the later name scans.
                                    triangle53_6.Top = ctrl.Top
                                    triangle53_6.Left = ctrl.Left + 30
                                    triangle53_6.Enabled = False
                                    ' The outer loops keep running after a match, so another
                                    ' disabled triangle that also lies within tolerance of the new
                                    ' position snaps the piece again and overwrites chiffre2d.
                                    trg1 = 1
                                Else
                                    ' The piece moves onto triangle53_1's coordinates. Enabled is
                                    ' not touched here because, on a first match, the piece has
                                    ' not been disabled yet.
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left

                                    ' Leaving here keeps branches 2 and 3 from running with the
                                    ' piece already moved back, and it also skips the counter.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            'next !!! a 
        Next

        ' This search runs only after an anchor was found, because its exact comparisons depend on
        ' the snapped Left and Top.
        If trg1 = 1 Then
            'recherche situation du triangle pour savoir s'il est au milieu (deja calcule?)
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' An exact match is needed for a placed triangle 30 pixels to the
                                ' right on the same row. With triangle53_6 at Left 230, Top 100,
                                ' only a control at Left 260, Top 100 qualifies, and its left side
                                ' (g suffix) is tested.
                                If (triangle53_6.Left + 30 = ctrl2.Left) And (triangle53_6.Top = ctrl2.Top) Then
                                    ' A left side accepts only colours 1 and 4; any other colour
                                    ' undoes the whole placement.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' For a g side, chiffrage's result is read from chiffreg;
                                        ' chiffre3g is later paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        ' Enabled goes back to True because the anchor step
                                        ' disabled the piece; if it stayed disabled, the scans
                                        ' here would count it as a placed triangle. Exit Sub also
                                        ' skips the calculation and the counter.
                                        triangle53_6.Enabled = True


                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
                'next!!! c
            Next

        End If

        ' This search also needs the snapped position. It looks for a placed triangle directly
        ' above.
        If trg1 = 1 Then
            'haut
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Directly above means 53 pixels higher in the same column: a
                                ' piece at Top 100, Left 230 needs a control at Top 47, Left 230.
                                ' That neighbour's bottom side (b suffix) is the one tested.
                                If (triangle53_6.Top - 53 = ctrl3.Top) And (triangle53_6.Left = ctrl3.Left) Then
                                    ' A bottom side accepts only colours 3 and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b holds the upper neighbour's bottom value,
                                        ' which is later paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        ' Restores the Enabled flag cleared by the anchor step, as
                                        ' in the right-neighbour search.
                                        triangle53_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
                'next!!! f
            Next

        End If

        'Triangles les plus hauts
        For h = 1 To 61 Step 1
            ' Only the even second indices 2, 4 and 6 are tried, the opposite of the odd ones used
            ' for anchors.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This check runs whether or not an anchor was found. A disabled
                            ' even-indexed triangle at exactly the same Left and Top means the
                            ' spot is taken, so the piece is sent back and the handler ends before
                            ' branches 2 and 3 and the counter. The name test keeps triangle53_6
                            ' from matching itself.
                            If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                triangle53_6.Enabled = True
                                triangle53_6.Top = triangle53_1.Top
                                triangle53_6.Left = triangle53_1.Left
                                triangle53_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
            'next!!!h
        Next

        'Lancement du calcul !
        If trg1 = 1 Then

            'déclarations: calculs:

            Dim calcul53calculseul As New calculseul
            ' A new calculseul form is created for each successful drop. Show is non-modal, so the
            ' handler goes on to fill the form's boxes after it appears.
            calcul53calculseul.Show()
            ' Timer2 starts and valide becomes "1" as soon as a calculation form opens, before any
            ' of its boxes are filled.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign for all three pairs; for a value outside 1 to 4, none of
            ' the branches writes chiffre1, chiffre2 or signe1.
            If operation = 1 Then
                '1er calcul: addition!
                calcul53calculseul.chiffre1.Text = chiffre2d
                ' The first pair puts the left neighbour's right-side value chiffre2d beside
                ' triangle53_6's left value chiffre1g, which is 1.
                calcul53calculseul.chiffre2.Text = chiffre1g
                calcul53calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then

                '1er calcul: soustraction
                If chiffre2d > chiffre1g Then

                    ' The larger value goes first. Example: chiffre2d = 3 and chiffre1g = 1 give 3
                    ' - 1; with chiffre2d = 1 the values are equal, the Else branch runs and the
                    ' display is the same.
                    calcul53calculseul.chiffre1.Text = chiffre2d
                    calcul53calculseul.chiffre2.Text = chiffre1g
                Else
                    calcul53calculseul.chiffre1.Text = chiffre1g
                    calcul53calculseul.chiffre2.Text = chiffre2d
                End If
                calcul53calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then

                '1er calcul: multiplication!
                'critère aléatoire pour déterminer sur quel triangle est basé le premier chiffre (aléatoire) de la multipli>
                'DACORD, voici le glorieux Ramdomize: voir qu'on en a pas vu l'utilité ds Form2_timer, et ici, c'est le contraire (afin de randomizer)
                Randomize()
                'VB.Net: Int étant une fonction mathématique: chiffre entiers: nos valeurs 1 et 2 sont ici dépassées de cette contrainte: on additionne donc 1.
                '2*nombre au hasard+1, le hasard étant un nombre entre 0 et 1: on aura 1 ou 3 (2 pour le smathématiciens)
                mul = Int(2 * Rnd() + 1)

                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies from
                ' 1 up to 3 and Int gives 1 or 2. For example, Rnd 0.3 gives 1.6, so 1, and Rnd
                ' 0.8 gives 2.6, so 2. mul only decides which value is written first.
                If mul = 1 Then
                    calcul53calculseul.chiffre1.Text = chiffre2d
                    calcul53calculseul.chiffre2.Text = chiffre1g
                Else
                    calcul53calculseul.chiffre1.Text = chiffre1g
                    calcul53calculseul.chiffre2.Text = chiffre2d
                End If
                calcul53calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger value first. Example: chiffre2d = 4 and chiffre1g
                ' = 1 give 4 : 1.
                If chiffre2d > chiffre1g Then

                    calcul53calculseul.chiffre1.Text = chiffre2d
                    calcul53calculseul.chiffre2.Text = chiffre1g
                Else
                    calcul53calculseul.chiffre1.Text = chiffre1g
                    calcul53calculseul.chiffre2.Text = chiffre2d
                End If
                calcul53calculseul.signe1.Text = ":"

            End If
            ''####################
            ' Déclarations: signe et total DES 2 AUTRES CALCULS
            ''############
            If trd1 = 1 Then

                ' The second pair is written only when a right neighbour was found: its left value
                ' chiffre3g goes with triangle53_6's right value chiffre1d, which is 4.
                If operation = 1 Then
                    calcul53calculseul.chiffre3.Text = chiffre3g
                    calcul53calculseul.chiffre4.Text = chiffre1d
                    calcul53calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 6 gives 6 - 4, while chiffre3g = 2 takes the Else
                    ' branch and gives 4 - 2.
                    If chiffre3g > chiffre1d Then

                        calcul53calculseul.chiffre3.Text = chiffre3g
                        calcul53calculseul.chiffre4.Text = chiffre1d

                    Else
                        calcul53calculseul.chiffre3.Text = chiffre1d
                        calcul53calculseul.chiffre4.Text = chiffre3g
                    End If

                    calcul53calculseul.signe2.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    ' This is a fresh draw, so the second pair's order does not follow the first
                    ' pair's.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul53calculseul.chiffre3.Text = chiffre3g
                        calcul53calculseul.chiffre4.Text = chiffre1d
                    Else
                        calcul53calculseul.chiffre3.Text = chiffre1d
                        calcul53calculseul.chiffre4.Text = chiffre3g
                    End If
                    calcul53calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calcul53calculseul.chiffre3.Text = chiffre3g
                        calcul53calculseul.chiffre4.Text = chiffre1d
                    Else
                        calcul53calculseul.chiffre3.Text = chiffre1d
                        calcul53calculseul.chiffre4.Text = chiffre3g
                    End If
                    calcul53calculseul.signe2.Text = ":"

                End If
            End If
            ''#####################
            ' Déclarations: total et signe du total
            '###################
            If trh1 = 1 Then
                ' The third pair is written only when a neighbour above was found: its bottom
                ' value chiffre4b goes with triangle53_6's top value chiffre1h, which is 1.
                If operation = 1 Then
                    calcul53calculseul.chiffre5.Text = chiffre4b
                    calcul53calculseul.chiffre6.Text = chiffre1h
                    calcul53calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    'pas de soustraction de négatifs, pas de division par 0
                    'Ressembler au modèle pour commencer: combinaison 1 + 2x3
                    If chiffre4b > chiffre1h Then

                        calcul53calculseul.chiffre5.Text = chiffre4b
                        calcul53calculseul.chiffre6.Text = chiffre1h
                    Else
                        calcul53calculseul.chiffre5.Text = chiffre1h
                        calcul53calculseul.chiffre6.Text = chiffre4b
                    End If
                    calcul53calculseul.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul53calculseul.chiffre5.Text = chiffre4b
                        calcul53calculseul.chiffre6.Text = chiffre1h
                    Else
                        calcul53calculseul.chiffre5.Text = chiffre1h
                        calcul53calculseul.chiffre6.Text = chiffre4b
                    End If
                    calcul53calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then

                        calcul53calculseul.chiffre5.Text = chiffre4b
                        calcul53calculseul.chiffre6.Text = chiffre1h
                    Else
                        calcul53calculseul.chiffre5.Text = chiffre1h
                        calcul53calculseul.chiffre6.Text = chiffre4b
                    End If
                    calcul53calculseul.signe3.Text = ":"

                End If
            End If

            'ACHTUNG !!!!!!!!!!!!!!!!!!!
            '(pas de 0 pour speriants)


            If trd1 = 0 Then
                ' Pairs that were not found are filled with "/" and their result box is disabled,
                ' so the form shows only the operations this drop created.
                calcul53calculseul.chiffre3.Text = "/"
                calcul53calculseul.chiffre4.Text = "/"
                calcul53calculseul.resultat2.Text = "/"

                calcul53calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul53calculseul.chiffre5.Text = "/"
                calcul53calculseul.chiffre6.Text = "/"
                calcul53calculseul.resultat3.Text = "/"

                calcul53calculseul.resultat3.Enabled = False

            End If

            ' total is disabled only when both extra pairs are missing; with either one present it
            ' stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul53calculseul.total.Text = "/"
                calcul53calculseul.total.Enabled = False
            End If

            'multiples:
            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, each operand label in use gets nombrechiffre followed
                ' by " x", for example "3 x". m1 and m2 belong to the first pair, m3 and m4 to the
                ' second, and m5 and m6 to the third.
                calcul53calculseul.m1.Text = nombrechiffre & " x"
                calcul53calculseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul53calculseul.m3.Text = nombrechiffre & " x"
                    calcul53calculseul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul53calculseul.m5.Text = nombrechiffre & " x"
                    calcul53calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ''############################################################"
        'création en cas d'echec du calcul gauche:
        ' recherche pour le bord droit: carré droit (milieu)
        'dans le cas invraisemblable où triangle53-6 est mit dans le bon carré 53 !!!
        ''############################################################"
        If trg1 = 0 Then

            ' The second branch reuses the odd-index scan, now looking for a placed triangle to
            ' the right of the drop.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 pixels left of ctrl on the same row, with 10
                                ' pixels of tolerance each way. Example: ctrl at Left 200, Top 100
                                ' and a drop at Left 163, Top 108 give -7 and 8, so the drop snaps
                                ' to 170, 100.
                                If (triangle53_6.Top - ctrl.Top <= 10 And triangle53_6.Top - ctrl.Top >= -10) And (triangle53_6.Left - (ctrl.Left - 30) <= 10 And triangle53_6.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Here ctrl is the right neighbour, so its left side (g) is
                                    ' tested with the left-side colours 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g will face triangle53_6's right value chiffre1d
                                        ' in this branch's first pair.
                                        chiffre2g = chiffreg
                                        triangle53_6.Top = ctrl.Top
                                        triangle53_6.Left = ctrl.Left - 30
                                        triangle53_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch of the handler.
                                        gauche = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        ' As in branch 1, a wrong colour ends the handler before
                                        ' branch 3 and the counter.
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
                'next!!! a
            Next

            ' Triangles les plus droits
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the piece snapped, a neighbour on its left must sit
                                    ' exactly 30 pixels further left on the same row; its right
                                    ' side (d) accepts colours 1 to 4.
                                    If (triangle53_6.Left - 30 = ctrl2.Left) And (triangle53_6.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            ' Restores the Enabled flag that the branch-2 anchor
                                            ' step cleared.
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                    'next!!! c

                Next


            End If

            If trg2 = 1 Then
                'haut
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' This uses the same upper-neighbour test as branch 1 (53
                                    ' pixels higher, same Left, bottom colours 3 or 4) and stores
                                    ' the value in the same chiffre4b field.
                                    If (triangle53_6.Top - 53 = ctrl3.Top) And (triangle53_6.Left = ctrl3.Left) Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True


                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next
                    Next
                    'next!!! f
                Next

            End If


            'Triangles les plus hauts
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' This is the same overlap check as after branch 1; a hit sends
                                ' the piece back and leaves before branch 3.
                                If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                    triangle53_6.Enabled = True
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    triangle53_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
                'next!!!h
            Next

            'création en cas d'echec du calcul droit:

            If trg2 = 1 Then

                'déclarations: calculs:

                Dim calcul53calculseul2 As New calculseul
                ' This is a separate form instance from the branch-1 one; only one of the two can
                ' open on a release, because this branch needs trg1 = 0.
                calcul53calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    '1er calcul: addition!
                    calcul53calculseul2.chiffre1.Text = chiffre2g
                    ' The first pair for branch 2 puts the right neighbour's left value chiffre2g
                    ' beside triangle53_6's right value chiffre1d, which is 4.
                    calcul53calculseul2.chiffre2.Text = chiffre1d
                    calcul53calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    '1er calcul: soustraction
                    If chiffre2g > chiffre1d Then

                        ' Example: chiffre2g = 2 and chiffre1d = 4 take the Else branch and give 4
                        ' - 2.
                        calcul53calculseul2.chiffre1.Text = chiffre2g
                        calcul53calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calcul53calculseul2.chiffre1.Text = chiffre1d
                        calcul53calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calcul53calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then


                    '1er calcul: multiplication!
                    'critère aléatoire pour déterminer sur quel triangle est basé le premier chiffre (aléatoire) de la multipli>
                    'DACORD, voici le glorieux Ramdomize: voir qu'on en a pas vu l'utilité ds Form2_timer, et ici, c'est le contraire (afin de randomizer)
                    Randomize()
                    'VB.Net: Int étant une fonction mathématique: chiffre entiers: nos valeurs 1 et 2 sont ici dépassées de cette contrainte: on additionne donc 1.
                    '2*nombre au hasard+1, le hasard étant un nombre entre 0 et 1: on aura 1 ou 3 (2 pour le smathématiciens)
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul53calculseul2.chiffre1.Text = chiffre2g
                        calcul53calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calcul53calculseul2.chiffre1.Text = chiffre1d
                        calcul53calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calcul53calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul53calculseul2.chiffre1.Text = chiffre2g
                        calcul53calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calcul53calculseul2.chiffre1.Text = chiffre1d
                        calcul53calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calcul53calculseul2.signe1.Text = ":"

                End If
                ''####################
                ' Déclarations: signe et total DES 2 AUTRES CALCULS
                ''############
                If trd2 = 1 Then

                    If operation = 1 Then
                        ' The second pair for branch 2 comes from the left neighbour: chiffre3d
                        ' beside triangle53_6's left value chiffre1g, which is 1.
                        calcul53calculseul2.chiffre3.Text = chiffre3d
                        calcul53calculseul2.chiffre4.Text = chiffre1g
                        calcul53calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul53calculseul2.chiffre3.Text = chiffre3d
                            calcul53calculseul2.chiffre4.Text = chiffre1g

                        Else
                            calcul53calculseul2.chiffre3.Text = chiffre1g
                            calcul53calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calcul53calculseul2.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        'nombre aléatoire
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul53calculseul2.chiffre3.Text = chiffre3d
                            calcul53calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calcul53calculseul2.chiffre3.Text = chiffre1g
                            calcul53calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calcul53calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul53calculseul2.chiffre3.Text = chiffre3d
                            calcul53calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calcul53calculseul2.chiffre3.Text = chiffre1g
                            calcul53calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calcul53calculseul2.signe2.Text = ":"

                    End If
                End If
                ''#####################
                ' Déclarations: total et signe du total
                '###################
                If trh2 = 1 Then
                    If operation = 1 Then
                        ' The third pair uses the upper neighbour exactly as in branch 1.
                        calcul53calculseul2.chiffre5.Text = chiffre4b
                        calcul53calculseul2.chiffre6.Text = chiffre1h
                        calcul53calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        'pas de soustraction de négatifs, pas de division par 0
                        'Ressembler au modèle pour commencer: combinaison 1 + 2x3
                        If chiffre4b > chiffre1h Then

                            calcul53calculseul2.chiffre5.Text = chiffre4b
                            calcul53calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calcul53calculseul2.chiffre5.Text = chiffre1h
                            calcul53calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calcul53calculseul2.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul53calculseul2.chiffre5.Text = chiffre4b
                            calcul53calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calcul53calculseul2.chiffre5.Text = chiffre1h
                            calcul53calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calcul53calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            calcul53calculseul2.chiffre5.Text = chiffre4b
                            calcul53calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calcul53calculseul2.chiffre5.Text = chiffre1h
                            calcul53calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calcul53calculseul2.signe3.Text = ":"

                    End If
                End If
                'ACHTUNG !!!!!!!!!!!!!!!!!!!
                '(pas de 0 pour sperants)

                If trd2 = 0 Then
                    ' Missing pairs are filled the same way as in branch 1, on this branch's form
                    ' instance.
                    calcul53calculseul2.chiffre3.Text = "/"
                    calcul53calculseul2.chiffre4.Text = "/"
                    calcul53calculseul2.resultat2.Text = "/"

                    calcul53calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul53calculseul2.chiffre5.Text = "/"
                    calcul53calculseul2.chiffre6.Text = "/"
                    calcul53calculseul2.resultat3.Text = "/"

                    calcul53calculseul2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul53calculseul2.total.Text = "/"
                    calcul53calculseul2.total.Enabled = False
                End If

                'multiples:
                If chiffremultiple = 1 Then

                    calcul53calculseul2.m1.Text = nombrechiffre & " x"
                    calcul53calculseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul53calculseul2.m3.Text = nombrechiffre & " x"
                        calcul53calculseul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul53calculseul2.m5.Text = nombrechiffre & " x"
                        calcul53calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ''############################################################"
        'création en cas d'echec du calcul gauche:
        ' recherche pour le bord gauche: carré droit (milieu)
        'dans le cas invraisemblable où triangle53-6 est mit dans le bon carré 53 !!!
        ''############################################################"

        If trg1 = 0 And trg2 = 0 Then
            ' The third branch runs only when neither side anchor matched. It looks for a placed
            ' triangle directly above the drop, so that triangle53_6 sits beneath it.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The drop must lie within 10 pixels of (ctrl.Left, ctrl.Top +
                                ' 53). Example: ctrl at Top 100, Left 200 and a drop at Top 160,
                                ' Left 195 give 160 - 100 - 53 = 7 and -5, so the drop snaps to
                                ' Top 153, Left 200.
                                If (triangle53_6.Top - ctrl.Top - 53 <= 10 And triangle53_6.Top - ctrl.Top - 53 >= -10) And (triangle53_6.Left - ctrl.Left <= 10 And triangle53_6.Left - ctrl.Left >= -10) Then
                                    ' The upper triangle's bottom side (b) accepts only colours 3
                                    ' and 4; other colours send the piece back and end the
                                    ' handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is the upper neighbour's bottom value, paired
                                        ' with chiffre1h in the first pair.
                                        chiffre2b = chiffreb
                                        triangle53_6.Top = ctrl.Top + 53
                                        triangle53_6.Left = ctrl.Left
                                        triangle53_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
                'next!!! a
            Next

            If trg3 = 1 Then
                'droit
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' In this branch the second pair comes from a neighbour on the
                                    ' left: exactly 30 pixels further left, same Top, right-side
                                    ' colours 1 to 4.
                                    If (triangle53_6.Left - 30 = ctrl2.Left) And (triangle53_6.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True


                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                    'next!!! c
                Next

            End If

            If trg3 = 1 Then
                'gauche
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The third pair comes from a neighbour on the right, 30
                                    ' pixels further right on the same row. Its left side accepts
                                    ' colours 1 and 4, and its value goes to chiffre4g, not
                                    ' chiffre4b.
                                    If (triangle53_6.Left + 30 = ctrl3.Left) And (triangle53_6.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True


                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                    'next!!! f
                Next

            End If


            'Triangles les plus hauts
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' This last overlap check also runs when no branch-3 anchor was
                                ' found; a hit undoes any branch-3 placement.
                                If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                    triangle53_6.Enabled = True
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    triangle53_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
                'next!!!h
            Next

            'création en cas d'echec du calcul gauche:

            If trg3 = 1 Then

                'déclarations: calculs:

                Dim calcul53calculseul3 As New calculseul
                calcul53calculseul3.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    '1er calcul: addition!
                    calcul53calculseul3.chiffre1.Text = chiffre2b
                    ' The first pair for branch 3 puts chiffre2b, from the triangle above, beside
                    ' chiffre1h, which is 1.
                    calcul53calculseul3.chiffre2.Text = chiffre1h
                    calcul53calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    '1er calcul: soustraction
                    If chiffre2b > chiffre1h Then

                        calcul53calculseul3.chiffre1.Text = chiffre2b
                        calcul53calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calcul53calculseul3.chiffre1.Text = chiffre1h
                        calcul53calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calcul53calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then


                    '1er calcul: multiplication!
                    'critère aléatoire pour déterminer sur quel triangle est basé le premier chiffre (aléatoire) de la multipli>
                    'DACORD, voici le glorieux Ramdomize: voir qu'on en a pas vu l'utilité ds Form2_timer, et ici, c'est le contraire (afin de randomizer)
                    Randomize()
                    'VB.Net: Int étant une fonction mathématique: chiffre entiers: nos valeurs 1 et 2 sont ici dépassées de cette contrainte: on additionne donc 1.
                    '2*nombre au hasard+1, le hasard étant un nombre entre 0 et 1: on aura 1 ou 3 (2 pour le smathématiciens)
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul53calculseul3.chiffre1.Text = chiffre2b
                        calcul53calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calcul53calculseul3.chiffre1.Text = chiffre1h
                        calcul53calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calcul53calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        calcul53calculseul3.chiffre1.Text = chiffre2b
                        calcul53calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calcul53calculseul3.chiffre1.Text = chiffre1h
                        calcul53calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calcul53calculseul3.signe1.Text = ":"

                End If
                ''####################
                ' Déclarations: signe et total DES 2 AUTRES CALCULS
                ''############

                If trd3 = 1 Then

                    If operation = 1 Then
                        ' The second pair puts the left neighbour's chiffre3d beside chiffre1g, as
                        ' in branch 2.
                        calcul53calculseul3.chiffre3.Text = chiffre3d
                        calcul53calculseul3.chiffre4.Text = chiffre1g
                        calcul53calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul53calculseul3.chiffre3.Text = chiffre3d
                            calcul53calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calcul53calculseul3.chiffre3.Text = chiffre1g
                            calcul53calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calcul53calculseul3.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        'nombre aléatoire
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul53calculseul3.chiffre3.Text = chiffre3d
                            calcul53calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calcul53calculseul3.chiffre3.Text = chiffre1g
                            calcul53calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calcul53calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul53calculseul3.chiffre3.Text = chiffre3d
                            calcul53calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calcul53calculseul3.chiffre3.Text = chiffre1g
                            calcul53calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calcul53calculseul3.signe2.Text = ":"

                    End If
                End If
                ''#####################
                ' Déclarations: total et signe du total
                '###################
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' The third pair puts the right neighbour's chiffre4g beside
                        ' triangle53_6's right value chiffre1d, which is 4. Example with
                        ' subtraction: chiffre4g = 7 gives 7 - 4.
                        calcul53calculseul3.chiffre5.Text = chiffre4g
                        calcul53calculseul3.chiffre6.Text = chiffre1d
                        calcul53calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        'pas de soustraction de négatifs, pas de division par 0
                        'Ressembler au modèle pour commencer: combinaison 1 + 2x3
                        If chiffre4g > chiffre1d Then

                            calcul53calculseul3.chiffre5.Text = chiffre4g
                            calcul53calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calcul53calculseul3.chiffre5.Text = chiffre1d
                            calcul53calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calcul53calculseul3.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul53calculseul3.chiffre5.Text = chiffre4g
                            calcul53calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calcul53calculseul3.chiffre5.Text = chiffre1d
                            calcul53calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calcul53calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then

                            calcul53calculseul3.chiffre5.Text = chiffre4g
                            calcul53calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calcul53calculseul3.chiffre5.Text = chiffre1d
                            calcul53calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calcul53calculseul3.signe3.Text = ":"

                    End If
                End If

                'ACHTUNG !!!!!!!!!!!!!!!!!!!
                '(pas de 0 pour sperants)
                'placer des signes dans les cases vides

                If trd3 = 0 Then
                    ' Missing pairs get "/" and a disabled result box, as in the other two
                    ' branches.
                    calcul53calculseul3.chiffre3.Text = "/"
                    calcul53calculseul3.chiffre4.Text = "/"
                    calcul53calculseul3.resultat2.Text = "/"

                    calcul53calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul53calculseul3.chiffre5.Text = "/"
                    calcul53calculseul3.chiffre6.Text = "/"
                    calcul53calculseul3.resultat3.Text = "/"

                    calcul53calculseul3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul53calculseul3.total.Text = "/"
                    calcul53calculseul3.total.Enabled = False
                End If

                'multiples:
                If chiffremultiple = 1 Then

                    calcul53calculseul3.m1.Text = nombrechiffre & " x"
                    calcul53calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul53calculseul3.m3.Text = nombrechiffre & " x"
                        calcul53calculseul3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calcul53calculseul3.m5.Text = nombrechiffre & " x"
                        calcul53calculseul3.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        'ACTION AU MMMH Zz
        ''####################################################"
        'dans le cas où le triangle est à un endroit inoportun : possibilité de trouver l'endroit adeuquat:
        'la proc serait longue (à calculer)
        'donc réparation plus simple: triangle53-6 revient à sa position de départ
        ''####################################################"

        'Il n'est mis en place que pour ne pas avoir de contre sens lors du point de vue logique des calculs.
        '"voyez un triangle et déduisez le calcul!" est en argot le principe de cette proc.
        'Il n'est donc mis en place que pour le concept....mais AUSSI pour le cas ou un triangle serait mal mis, où trg1=0 car invraisemblable mais improbable (sans le check 0, il y aurait pour une meme position 2 calculs ,ou un calcul et un triangle transparent) !!!
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This point is reached with all anchors at 0 only when no early exit happened. The
            ' piece returns to triangle53_1's position and Enabled is left as it was, since no
            ' branch disabled it.
            triangle53_6.Top = triangle53_1.Top
            triangle53_6.Left = triangle53_1.Left

        End If
        'compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            'ON INCREMENTE LE COMPTEUR
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle goes up by one per successful drop, however many pairs were found.
            ' At most one of trg1, trg2 and trg3 can be 1, because each later branch runs only
            ' while the earlier anchors are 0.
            compteur.Text = compteurtriangle

        End If
        ''###############################################################'
    End Sub
End Class
