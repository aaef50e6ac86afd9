Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of tile triangle57_3. The drop is tried against three anchor positions
    ''' in turn: to the right of a placed tile, to its left, then above it. The first anchor that
    ''' fits snaps the tile into place. The tile's other two sides are then checked for placed
    ''' neighbours, one calculseul window is opened and the count goes up by one. A drop that fits
    ''' nowhere sends the tile back to the position of triangle57_2.
    ''' </summary>
    Private Sub triangle57_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_3.MouseUpEvent
        If e.button = 2 Then 'clic droit pour retourner le triangle
            ' A right click swaps this tile for triangle57_4 and brings that one to the front. The
            ' placement checks below do not run for triangle57_3.
            triangle57_3.Visible = False
            triangle57_4.Visible = True
            triangle57_4.BringToFront()
            Exit Sub

        End If

        ' Only a left-button release clears _mouseDown.
        If e.button = 1 Then '1d : molette, 2d : droit, 1g : gauche
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release. A result from an earlier drop therefore
        ' cannot open a window or raise the count for this one.
        trg1 = 0 'permet de savoir si le triangle est correctement posé pour pouvoir faire un calcul
        trd1 = 0
        trh1 = 0
        trg2 = 0 'permet de savoir si le triangle est correctement posé pour pouvoir faire un calcul
        trd2 = 0
        trh2 = 0
        trg3 = 0 'permet de savoir si le triangle est correctement posé pour pouvoir faire un calcul
        trd3 = 0
        trh3 = 0


        ' These are the numbers on this tile's left, right and bottom sides. Each exercise below
        ' pairs one of them with a neighbour's number, so they must be set before any scan runs.
        chiffre1g = 3  'désactivation de la sécurité a

        chiffre1d = 1 '  désactivation de la sécurité 4
        chiffre1b = 6 'désactivation de la sécurité 9

        'programme de la pose du triangle haut gauche

        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each of the 183 generated names is compared against every control in Panel1. The
                ' scan does not stop at the first match, so a later anchor within reach can move
                ' the tile again after an earlier snap.
                For Each ctrl In Panel1.Controls


                    ' The generated name is the only link to a control. A control whose name does
                    ' not follow "triangleN_M" drops out of every scan.
                    If ctrl.Name = triangle Then 'petite securite si pas de triangle sous le triangle choisi
                        ' Only placed (disabled) tiles count as anchors, and only those whose Top
                        ' is more than one tile height above the top of socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The trailing letter picks which
                            ' side of the anchor is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so these lines must stay in this order.
                            couleur_triangle()

                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' anchor. Example: an anchor at Left 200, Top 100 and a drop at Left
                            ' 235, Top 95 give 5 and -5, so the tile snaps to Left 230, Top 100.
                            If triangle57_3.Top - ctrl.Top <= 10 And triangle57_3.Top - ctrl.Top >= -10 And triangle57_3.Left - (ctrl.Left + 30) <= 10 And triangle57_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' For this side only colours 2 and 4 are accepted. Any other
                                ' colour on an anchor within reach rejects the drop at once, even
                                ' if another anchor further on would have matched.
                                If couleur = 2 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle57_3.Top = ctrl.Top
                                    triangle57_3.Left = ctrl.Left + 30
                                    ' Being disabled is what marks a tile as placed for every
                                    ' other scan, which all test Enabled = False. A tile must stay
                                    ' disabled only while it sits on the board.
                                    triangle57_3.Enabled = False 'desactive le triangle si il est bien posé

                                    trg1 = 1

                                Else

                                    triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                    triangle57_3.Left = triangle57_2.Left

                                    ' Leaving here skips the counter and the final reset. The tile
                                    ' has already been sent back just above.
                                    Exit Sub


                                End If

                            End If


                        End If

                    End If


                Next

            Next
        Next


        'programme de la pose du triangle à droite du haut gauche

        If trg1 = 1 Then 'verifie d'abord que le premier est posé

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then 'petite securite si pas de triangle sous le triangle choisi
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Exact equality is used because the tile has just been snapped
                                ' onto an anchor's coordinates in steps of 30 across and 53 down.
                                ' A tile lying off those steps is never seen as a neighbour.
                                If triangle57_3.Left + 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                    ' Any of colours 1 to 4 is accepted on a neighbour's left
                                    ' side. Any other value rejects the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else

                                        triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                        triangle57_3.Left = triangle57_2.Left
                                        ' The tile was disabled when it snapped, so it is
                                        ' re-enabled here. Otherwise it would still count as
                                        ' placed and could not be dragged again.
                                        triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If


                    Next

                Next
            Next

        End If


        'programme de la pose du triangle à droite du haut gauche

        If trg1 = 1 Then  'verifie d'abord que le premier est posé
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then 'petite securite si pas de triangle sous le triangle choisi
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' This looks for a neighbour exactly 53 pixels below with the same
                                ' Left. Its "h" side must be colour 3 or 4.
                                If triangle57_3.Top + 53 = ctrl3.Top And triangle57_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                        triangle57_3.Left = triangle57_2.Left
                                        triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        'programme pour voir si un autre triangle ne vient pas le remplacer
        For h = 1 To 61 'h remplace f : le g gg est déjà pris
            ' Only odd suffixes _1, _3 and _5 are checked here, looking for a placed tile already
            ' at exactly this spot. triangle57_3 has an odd suffix itself, so its own name is
            ' excluded or it would always collide with itself.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then 'petite securite si pas de triangle sous le triangle choisi
                        If ctrl4.Enabled = False Then

                            If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then

                                triangle57_3.Enabled = True
                                triangle57_3.Top = triangle57_2.Top
                                triangle57_3.Left = triangle57_2.Left
                                triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou

                                ' Leaving here skips the counter even when a flag is already 1. A
                                ' tile pushed back from an occupied spot is therefore never
                                ' counted and never opens a window.
                                Exit Sub
                            End If
                        End If

                    End If

                Next

            Next
        Next


        'le ttriangle est posé il s'agit de calculer 
        If trg1 = 1 Then
            ' A new calculseul window opens for every accepted drop. Its first row always pairs
            ' the anchor's number with the number on the side of this tile that touches it.
            Dim F1 As calculseul
            F1 = New calculseul
            F1.Show()

            'commence par calcul du gauche
            If operation = 1 Then
                F1.chiffre1.Text = chiffre2d
                F1.chiffre2.Text = chiffre1g
                F1.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For subtraction the larger number is put first so the result is never negative.
                ' Example: 2 and 3 give 3 - 2.
                If chiffre2d > chiffre1g Then
                    F1.chiffre1.Text = chiffre2d
                    F1.chiffre2.Text = chiffre1g
                Else
                    F1.chiffre1.Text = chiffre1g
                    F1.chiffre2.Text = chiffre2d
                End If
                F1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd from the system timer before the factor order is drawn.
                Randomize()

                ' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with
                ' equal chance. The draw only decides which factor is shown first.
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
                ' Division also puts the larger number first, written with ":".
                If chiffre2d > chiffre1g Then
                    F1.chiffre1.Text = chiffre2d
                    F1.chiffre2.Text = chiffre1g
                Else
                    F1.chiffre1.Text = chiffre1g
                    F1.chiffre2.Text = chiffre2d
                End If
                F1.signe1.Text = ":"

            End If

            'ensuite  calcul du droit
            If trd1 = 1 Then
                If operation = 1 Then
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

            'ensuite  calcul du haut
            If trh1 = 1 Then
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

            ' A row with no matching neighbour shows "/" and its answer box is disabled so it
            ' cannot be filled in.
            If trd1 = 0 Then 'desactivation des champs non utilisé
                F1.chiffre3.Text = "/"
                F1.chiffre4.Text = "/"
                F1.resultat2.Text = "/"
                F1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then 'desactivation des champs non utilisé
                F1.chiffre5.Text = "/"
                F1.chiffre6.Text = "/"
                F1.resultat3.Text = "/"
                F1.resultat3.Enabled = False
            End If

            ' With only the first row in use there is nothing to add up, so the total box is shut
            ' as well.
            If trd1 = 0 And trh1 = 0 Then 'desactivation des champs non utilisé
                F1.total.Text = "/"
                F1.total.Enabled = False
            End If

            ' m1 and m2 always get the nombrechiffre prefix. The other pairs get it only when
            ' their row is in use.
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

        'recommence la meme chose pour le triangle en bas a gauche 

        'programme de la pose du triangle haut gauche
        If trg1 = 0 Then

            ' This is tried only when the right-hand anchor failed. The tile snaps 30 pixels left
            ' of a placed tile and reads that tile's "g" side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then 'petite securite si pas de triangle sous le triangle choisi
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This is the same ±10 window, centred on the anchor's Left minus
                                ' 30. Example: an anchor at Left 200 and a drop at Left 165 give
                                ' -5, so the tile snaps to Left 170.
                                If triangle57_3.Top - ctrl.Top <= 10 And triangle57_3.Top - ctrl.Top >= -10 And triangle57_3.Left - (ctrl.Left - 30) <= 10 And triangle57_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle57_3.Top = ctrl.Top
                                        triangle57_3.Left = ctrl.Left - 30
                                        triangle57_3.Enabled = False 'desactive le triangle si il est bien posé

                                        trg2 = 1
                                        ' gauche is set here and nowhere else in this handler, and
                                        ' the reset at the top does not clear it.
                                        gauche = 1

                                    Else
                                        triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                        triangle57_3.Left = triangle57_2.Left

                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If



                    Next

                Next
            Next


            'programme de la pose du triangle à droite du bas gauche

            If trg2 = 1 Then 'verifie d'abord que le premier est posé


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then 'petite securite si pas de triangle sous le triangle choisi
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' This looks for a neighbour 30 pixels left of the snapped
                                    ' tile, which is 60 left of the anchor. Its "d" side must be
                                    ' colour 2 or 4.
                                    If triangle57_3.Left - 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else

                                            triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next
                Next

            End If


            'programme de la pose du triangle à droite du bas gauche


            If trg2 = 1 Then  'verifie d'abord que le premier est posé
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then 'petite securite si pas de triangle sous le triangle choisi
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' This looks for a neighbour 53 pixels below, as in the first
                                    ' anchor case. It writes the same chiffre4h used there.
                                    If triangle57_3.Top + 53 = ctrl3.Top And triangle57_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else

                                            triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou
                                            Exit Sub


                                        End If


                                    End If

                                End If

                            End If


                        Next

                    Next
                Next
            End If

            'programme pour voir si un autre triangle ne vient pas le remplacer


            For h = 1 To 61 'h remplace f : le g gg est déjà pris
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then 'petite securite si pas de triangle sous le triangle choisi
                            If ctrl4.Enabled = False Then

                                ' This is the same occupancy check as for the first anchor.
                                ' Leaving here skips the counter.
                                If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then

                                    triangle57_3.Enabled = True
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou

                                    Exit Sub
                                End If
                            End If

                        End If

                    Next

                Next
            Next
            'le ttriangle est posé il s'agit de calculer 
            If trg2 = 1 Then
                ' This is the same window setup as for the first anchor. Here this tile's right
                ' number chiffre1d faces the anchor and its left number chiffre1g faces the second
                ' neighbour.
                Dim F1 As calculseul
                F1 = New calculseul
                F1.Show()

                'commence par calcul du gauche
                If operation = 1 Then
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

                'ensuite  calcul du droit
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

                'ensuite  calcul du haut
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

                If trd2 = 0 Then 'desactivation des champs non utilisé
                    F1.chiffre3.Text = "/"
                    F1.chiffre4.Text = "/"
                    F1.resultat2.Text = "/"
                    F1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then 'desactivation des champs non utilisé
                    F1.chiffre5.Text = "/"
                    F1.chiffre6.Text = "/"
                    F1.resultat3.Text = "/"
                    F1.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then 'desactivation des champs non utilisé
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

        'recommence la meme chose pour le triangle en haut à droite 

        'programme de la pose du triangle haut gauche
        If trg1 = 0 And trg2 = 0 Then

            ' This is tried only when neither side anchor fitted. The tile goes 53 pixels above a
            ' placed tile and reads that tile's "h" side. This tile's bottom number chiffre1b
            ' forms the first row.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then 'petite securite si pas de triangle sous le triangle choisi
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' This is a ±10 window around the anchor's Top minus 53. Example:
                                ' an anchor at Top 300 and a drop at Top 250 give 3, so the tile
                                ' snaps to Top 247.
                                If triangle57_3.Top - ctrl.Top + 53 <= 10 And triangle57_3.Top - ctrl.Top + 53 >= -10 And triangle57_3.Left - ctrl.Left <= 10 And triangle57_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle57_3.Top = ctrl.Top - 53
                                        triangle57_3.Left = ctrl.Left
                                        triangle57_3.Enabled = False 'desactive le triangle si il est bien posé

                                        trg3 = 1

                                    Else
                                        triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                        triangle57_3.Left = triangle57_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next
            Next


            'programme de la pose du triangle à droite du bas gauche

            If trg3 = 1 Then 'verifie d'abord que le premier est posé

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then 'petite securite si pas de triangle sous le triangle choisi
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' This looks for a neighbour 30 pixels to the left. Its "d"
                                    ' side must be colour 2 or 4, and a match sets trd3.
                                    If triangle57_3.Left - 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else

                                            triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next
                Next

            End If

            'programme de la pose du triangle à droite du bas gauche

            If trg3 = 1 Then  'verifie d'abord que le premier est posé
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then 'petite securite si pas de triangle sous le triangle choisi
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' This looks for a neighbour 30 pixels to the right. It also
                                    ' sets trd3, and any of colours 1 to 4 is accepted.
                                    If triangle57_3.Left + 30 = ctrl3.Left And triangle57_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'doit tenir compte des couleur pour savoir qui doit se positionner a droite
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else

                                            triangle57_3.Top = triangle57_2.Top 'revient a la position precedente si le triangle n'a pas le bon placement
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou
                                            Exit Sub


                                        End If

                                    End If


                                End If

                            End If
                        Next
                    Next
                Next
            End If

            'programme pour voir si un autre triangle ne vient pas le remplacer


            For h = 1 To 61 'h remplace f : le g gg est déjà pris
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then 'petite securite si pas de triangle sous le triangle choisi
                            If ctrl4.Enabled = False Then

                                ' This is the same occupancy check as for the other anchors.
                                ' Leaving here skips the counter.
                                If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then

                                    triangle57_3.Enabled = True
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    triangle57_3.Enabled = True 'oblige le controle a etre actif au cas ou

                                    Exit Sub
                                End If
                            End If

                        End If

                    Next

                Next
            Next
            'le ttriangle est posé il s'agit de calculer 
            If trg3 = 1 Then
                ' This is the same window setup. The first row pairs the anchor's "h" number with
                ' this tile's bottom number.
                Dim F1 As calculseul
                F1 = New calculseul
                F1.Show()

                'commence par calcul du gauche
                If operation = 1 Then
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

                'ensuite  calcul du droit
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
                'ensuite  calcul du haut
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


                If trd3 = 0 Then 'desactivation des champs non utilisé
                    F1.chiffre3.Text = "/"
                    F1.chiffre4.Text = "/"
                    F1.resultat2.Text = "/"
                    F1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then 'desactivation des champs non utilisé
                    F1.chiffre5.Text = "/"
                    F1.chiffre6.Text = "/"
                    F1.resultat3.Text = "/"
                    F1.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then 'desactivation des champs non utilisé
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
        'compteur 
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' One tile is counted per accepted drop, however many neighbour rows it opened.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        'retourne le triangle à sa position initiale
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' All three flags are 0 only when no anchor was within reach, so the tile goes back to
            ' the position of triangle57_2.
            triangle57_3.Top = triangle57_2.Top
            triangle57_3.Left = triangle57_2.Left
        End If

    End Sub

End Class
