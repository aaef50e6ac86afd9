' Handles the drop of the draggable tile triangle18_6 on Panel1. It tries up to three ways to
' attach the tile to a tile already placed, each only if the earlier ones failed to snap. Each
' attempt finds an anchor near a fixed offset, snaps onto it, looks for exact neighbours at fixed
' offsets, and rejects a spot already held by an even-suffixed tile. Colour codes and edge numbers
' pass through shared fields: couleur1 and chiffre are set before calling couleur_triangle and
' chiffrage, and couleur, chiffred, chiffreg and chiffreb are read after. A mismatch sends the
' tile back to triangle18_1's position; a snap opens a calculseul form and raises
' compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle18_6. The flags trg1..trh3 record which attempt
    ''' snapped and which neighbours were found. The chiffre fields hold the numbers shown on the
    ''' form. None of them are declared here, so their values outlive the call, and each drop must
    ''' set them again before they are read.
    ''' </summary>
    Private Sub triangle18_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_6.MouseUpEvent
        ' One results form per attempt. At most one of the three is created in a call, because
        ' attempt 2 runs only when trg1 is 0 and attempt 3 only when both trg1 and trg2 are 0.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' 2 is the right button in the ActiveX mouse event. It swaps this tile for triangle18_1.
        ' The handler leaves here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle18_6.Visible = False
            triangle18_1.Visible = True
            triangle18_1.BringToFront()
            Exit Sub

        End If

        ' 1 is the left button. Clearing _mouseDown ends the drag before the drop is judged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'trois triangles sont posés
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers on this tile's own edges. Each calculation line below pairs one of them with
        ' the number read from the matching edge of a touching tile, for example chiffre2d with
        ' chiffre1g in attempt 1.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1h = 9

        ' Attempt 1 tries to snap this tile 30 px to the right of a placed tile. Candidate names
        ' are triangle{a}_{b} with a from 1 to 61 and b in 1, 3, 5, and each name is checked
        ' against every control in Panel1. That gives 183 passes over Panel1.Controls.
        ' Even-suffixed tiles such as this one are never anchors here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        'comparaison de la position du triangle déplacé avec la position des autres triangles
                        If ctrl.Enabled = False And triangle18_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix. For triangle18_3 this gives "18_3", so couleur1 becomes
                            ' "coul18_3d", which asks for the anchor's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call as the colour code for
                            ' couleur1, so the call must come after couleur1 is set and before the
                            ' test below.
                            couleur_triangle()

                            'triangle au centre
                            If triangle18_6.Top - ctrl.Top <= 10 And triangle18_6.Top - ctrl.Top >= -10 And triangle18_6.Left - (ctrl.Left + 30) <= 10 And triangle18_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must carry code 2 or 4. Code 4 is accepted
                                ' on every edge checked in this handler. The other accepted codes
                                ' are 1 for g edges and 3 for b edges.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage works from the name placed in chiffre. Its result
                                    ' for a d edge is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' tests below use plain equality instead of a tolerance.
                                    triangle18_6.Top = ctrl.Top
                                    triangle18_6.Left = ctrl.Left + 30
                                    ' Marks the tile as placed. Because triangle18_6 is now
                                    ' disabled at this spot, the overlap scan further down has to
                                    ' skip it by name.
                                    triangle18_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: the tile goes back to triangle18_1's
                                    ' position and the handler ends with no form and no count. The
                                    ' loops do not stop after a successful snap, so a later anchor
                                    ' within tolerance can still reach this branch.
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If

                Next
            Next
        Next

        'triangle droite déposé
        If trg1 = 1 Then
            ' Looks for a placed odd-suffixed tile exactly 30 px right of the snapped tile on the
            ' same row. Example: snapped at Left 230, Top 100 means a neighbour at Left 260, Top
            ' 100. There is no tolerance, so this depends on both tiles having been snapped.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            'comparaison de la position du triangle déplacé avec la position des autres triangles
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is the one that touches this tile's right
                                ' side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                'triangle droite
                                If triangle18_6.Left + 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then

                                    ' On a mismatch the tile is re-enabled as well as moved back,
                                    ' because the snap above disabled it. trg1 stays 1, but
                                    ' exiting here skips the form and the counter.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        triangle18_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        'triangle haut déposé
        If trg1 = 1 Then
            ' Looks for a placed tile exactly 53 px above with the same Left, and checks its b
            ' edge. Example: snapped at Top 100, Left 230 means a tile at Top 47, Left 230.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            'comparaison de la position du triangle déplacé avec la position des autres triangles
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                'triangle haut
                                If triangle18_6.Top - 53 = ctrl3.Top And triangle18_6.Left = ctrl3.Left Then
                                    ' Only codes 3 or 4 fit a b edge. Any other code undoes the
                                    ' whole drop the same way as a side mismatch.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        triangle18_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' Rejects a spot held by a placed even-suffixed tile with exactly the same Top and Left.
        ' This scan runs even when trg1 is 0. On a hit the tile is re-enabled and sent back before
        ' any form is built, so an earlier snap in this call is dropped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then
                                triangle18_6.Enabled = True
                                triangle18_6.Top = triangle18_1.Top
                                triangle18_6.Left = triangle18_1.Left
                                triangle18_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()

            'gestion du calcul de la ligne1
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes in the first box, so the difference shown
                ' is not negative. When the two are equal, chiffre1g goes first, which shows the
                ' same pair either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Reseeds Rnd so the order of the factors changes between runs.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1. So 2*Rnd()+1 lies from 1
                ' up to but not including 3, and Int gives 1 or 2. That decides which factor is
                ' printed first.
                mul = Int(((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so the quotient shown is at least 1.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            'gestion du calcul de la ligne2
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
                    mul = Int(((2 * Rnd()) + 1))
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

            If trh1 = 1 Then
                'gestion du calcul de la ligne3
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            'si pas de triangle droit alors le calcul de cette ligne est annulé
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            'si pas de triangle haut alors le calcul de cette ligne est annulé
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            'si pas de triangle droit et pas de triangle haut alors le calcul de la ligne total  est annulé
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            'mitage en multiplication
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

        'pas de triangle retourné en bas droite
        If trg1 = 0 Then

            'trois triangles sont posés
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            'comparaison de la position du triangle déplacé avec la position des autres triangles
                            If ctrl.Enabled = False And triangle18_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' This time the anchor's g edge is read, the one facing a tile set
                                ' on its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                'triangle au centre
                                If triangle18_6.Top - ctrl.Top <= 10 And triangle18_6.Top - ctrl.Top >= -10 And triangle18_6.Left - (ctrl.Left - 30) <= 10 And triangle18_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_6.Top = ctrl.Top
                                        triangle18_6.Left = ctrl.Left - 30
                                        triangle18_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this attempt and is not read
                                        ' elsewhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle gauche déposé
            If trg2 = 1 Then
                ' Looks for a placed tile exactly 30 px further left on the same row, whose d edge
                ' touches this tile.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'comparaison de la position du triangle déplacé avec la position des autres triangles
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'triangle gauche
                                    If triangle18_6.Left - 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'triangle central déposé puis triangle haut déposé
            If trg2 = 1 Then
                ' The upper-neighbour test is the same as in attempt 1: exactly 53 px above with
                ' the same Left, b edge code 3 or 4. It stores into the same chiffre4b field.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'comparaison de la position du triangle déplacé avec la position des autres triangles
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    'triangle haut
                                    If triangle18_6.Top - 53 = ctrl3.Top And triangle18_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Same overlap rejection as in attempt 1. It runs whenever this attempt runs, whether
            ' or not trg2 was set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then
                                    triangle18_6.Enabled = True
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()

                'gestion du calcul de la ligne1
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The ordering rules match calcul1: the larger value goes first for "-" and
                    ' ":", and the order is random for "x".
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
                    mul = Int(((2 * Rnd()) + 1))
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

                'gestion du calcul de la ligne2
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
                        mul = Int(((2 * Rnd()) + 1))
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
                    'gestion du calcul de la ligne3
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                'si pas de triangle droit alors le calcul de cette ligne est annulé
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                'si pas de triangle haut alors le calcul de cette ligne est annulé
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                'si pas de triangle droit et pas de triangle haut alors le calcul de la ligne total  est annulé
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                'mitage en multiplication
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

        ' Attempt 3 runs only when both side attempts failed. It tries to hang the tile 53 px
        ' below a placed odd-suffixed anchor.
        If trg1 = 0 And trg2 = 0 Then

            'trois triangles sont posés
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'comparaison de la position du triangle déplacé avec la position des autres triangles
                            If ctrl.Enabled = False And triangle18_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Reads the anchor's b edge, the same edge the upper-neighbour
                                ' tests use.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                'triangle central
                                If triangle18_6.Top - ctrl.Top - 53 <= 10 And triangle18_6.Top - ctrl.Top - 53 >= -10 And triangle18_6.Left - ctrl.Left <= 10 And triangle18_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps exactly one row below, so the side neighbour tests
                                        ' can use equality.
                                        triangle18_6.Top = ctrl.Top + 53
                                        triangle18_6.Left = ctrl.Left
                                        triangle18_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            'triangle droit déposé
            If trg3 = 1 Then
                ' Looks for a tile exactly 30 px to the left on the new row, reading its d edge.
                ' The result goes into chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'comparaison de la position du triangle déplacé avec la position des autres triangles
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'triangle droite
                                    If triangle18_6.Left - 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            'triangle gauche déposé
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'comparaison de la position du triangle déplacé avec la position des autres triangles
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    'triangle gauche
                                    If triangle18_6.Left + 30 = ctrl3.Left And triangle18_6.Top = ctrl3.Top Then
                                        ' A g edge accepts codes 1 or 4. A mismatch re-enables the
                                        ' tile and sends it back, the same as the other neighbour
                                        ' checks.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' The overlap rejection is repeated for this attempt's snapped spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'comparaison de la position du triangle déplacé avec la position des autres triangles
                            If ctrl4.Enabled = False Then
                                If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then
                                    triangle18_6.Enabled = True
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()

                'gestion du calcul de la ligne1
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If

                'gestion du calcul de la ligne2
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
                        mul = Int(((2 * Rnd()) + 1))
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
                    'gestion du calcul de la ligne3
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                'si pas de triangle droit alors le calcul de cette ligne est annulé
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                'si pas de triangle haut alors le calcul de cette ligne est annulé
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                'si pas de triangle droit et pas de triangle haut alors le calcul de la ligne total  est annulé
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                'mitage en multiplication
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

        'pas de triangle retourné
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_6.Top = triangle18_1.Top
            triangle18_6.Left = triangle18_1.Left
        End If

        ' Reached only after a snap that passed every colour and overlap check, since every
        ' failure exits earlier. One is added to compteurtriangle and shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
