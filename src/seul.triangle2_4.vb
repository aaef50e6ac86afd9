Partial Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle2_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_4.MouseUpEvent

        If e.button = 2 Then
            triangle2_4.Visible = False
            triangle2_5.Visible = True
            triangle2_5.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then

            _mouseDown = False

        End If
        'remise à 0 à chaque pose
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 5
        'recherche des chiffres triangle a gauche de la position 1)
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            If triangle2_4.Top - ctrl.Top <= 10 And triangle2_4.Top - ctrl.Top >= -10 And triangle2_4.Left - (ctrl.Left + 30) <= 10 And triangle2_4.Left - (ctrl.Left + 30) >= -10 Then
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle2_4.Top = ctrl.Top
                                    triangle2_4.Left = ctrl.Left + 30

                                    triangle2_4.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle2_4.Top = triangle2_1.Top
                                    triangle2_4.Left = triangle2_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next

        Next

        'recherche nouveau chiffre triangle a droite de la position 1)
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle2_4.Left + 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle2_4.Top = triangle2_1.Top
                                        triangle2_4.Left = triangle2_1.Left
                                        triangle2_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next
                Next

            Next

        End If

        'recherche  autre chiffre triangle en-dessous de la position 1) freres jumeaux
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle2_4.Top - 53 = ctrl3.Top And triangle2_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle2_4.Top = triangle2_1.Top
                                        triangle2_4.Left = triangle2_1.Left
                                        triangle2_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next

            Next

        End If
        'remet à un triangle vert de la 2EME ligne
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.Name <> "triangle2_4" Then
                                triangle2_4.Enabled = True
                                triangle2_4.Top = triangle2_1.Top
                                triangle2_4.Left = triangle2_1.Left
                                triangle2_4.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' appel form 2 si solution trouvée

        If trg1 = 1 Then

            Dim Formulaire2 As New calculseul

            With Formulaire2
                .Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    Formulaire2.chiffre1.Text = chiffre2d
                    Formulaire2.chiffre2.Text = chiffre1g
                    Formulaire2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        Formulaire2.chiffre1.Text = chiffre2d
                        Formulaire2.chiffre2.Text = chiffre1g
                    Else
                        Formulaire2.chiffre1.Text = chiffre1g
                        Formulaire2.chiffre2.Text = chiffre2d
                    End If
                    Formulaire2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Formulaire2.chiffre1.Text = chiffre2d
                        Formulaire2.chiffre2.Text = chiffre1g
                    Else
                        Formulaire2.chiffre1.Text = chiffre1g
                        Formulaire2.chiffre2.Text = chiffre2d
                    End If
                    Formulaire2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2d > chiffre1g Then
                        Formulaire2.chiffre1.Text = chiffre2d
                        Formulaire2.chiffre2.Text = chiffre1g
                    Else
                        Formulaire2.chiffre1.Text = chiffre1g
                        Formulaire2.chiffre2.Text = chiffre2d
                    End If
                    Formulaire2.signe1.Text = ":"
                End If

                If trd1 = 1 Then
                    If operation = 1 Then
                        Formulaire2.chiffre3.Text = chiffre3g
                        Formulaire2.chiffre4.Text = chiffre1d
                        Formulaire2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            Formulaire2.chiffre3.Text = chiffre3g
                            Formulaire2.chiffre4.Text = chiffre1d
                        Else
                            Formulaire2.chiffre3.Text = chiffre1d
                            Formulaire2.chiffre4.Text = chiffre3g
                        End If
                        Formulaire2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Formulaire2.chiffre3.Text = chiffre3g
                            Formulaire2.chiffre4.Text = chiffre1d
                        Else
                            Formulaire2.chiffre3.Text = chiffre1d
                            Formulaire2.chiffre4.Text = chiffre3g
                        End If
                        Formulaire2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3g > chiffre1d Then
                            Formulaire2.chiffre3.Text = chiffre3g
                            Formulaire2.chiffre4.Text = chiffre1d
                        Else
                            Formulaire2.chiffre3.Text = chiffre1d
                            Formulaire2.chiffre4.Text = chiffre3g
                        End If
                        Formulaire2.signe2.Text = ":"
                    End If
                End If
                If trh1 = 1 Then
                    If operation = 1 Then
                        Formulaire2.chiffre5.Text = chiffre4b
                        Formulaire2.chiffre6.Text = chiffre1h
                        Formulaire2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            Formulaire2.chiffre5.Text = chiffre4b
                            Formulaire2.chiffre6.Text = chiffre1h
                        Else
                            Formulaire2.chiffre5.Text = chiffre1h
                            Formulaire2.chiffre6.Text = chiffre4b
                        End If
                        Formulaire2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Formulaire2.chiffre5.Text = chiffre4b
                            Formulaire2.chiffre6.Text = chiffre1h
                        Else
                            Formulaire2.chiffre5.Text = chiffre1h
                            Formulaire2.chiffre6.Text = chiffre4b
                        End If

                        Formulaire2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Formulaire2.chiffre5.Text = chiffre4b
                            Formulaire2.chiffre6.Text = chiffre1h
                        Else
                            Formulaire2.chiffre5.Text = chiffre1h
                            Formulaire2.chiffre6.Text = chiffre4b
                        End If

                        Formulaire2.signe3.Text = ":"
                    End If
                End If

                If trd1 = 0 Then
                    Formulaire2.chiffre3.Text = "/"
                    Formulaire2.chiffre4.Text = "/"
                    Formulaire2.resultat2.Text = "/"
                    Formulaire2.resultat2.Enabled = False
                End If
                If trh1 = 0 Then
                    Formulaire2.chiffre5.Text = "/"
                    Formulaire2.chiffre6.Text = "/"
                    Formulaire2.resultat3.Text = "/"
                    Formulaire2.resultat3.Enabled = False
                End If

                If trd1 = 0 And trh1 = 0 Then
                    Formulaire2.total.Text = "/"
                    Formulaire2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Formulaire2.m1.Text = nombrechiffre & " x"
                    Formulaire2.m2.Text = nombrechiffre & " x"
                    If trd1 = 1 Then
                        Formulaire2.m3.Text = nombrechiffre & " x"
                        Formulaire2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh1 = 1 Then
                        Formulaire2.m5.Text = nombrechiffre & " x"
                        Formulaire2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End With

        End If

        'recherche des chiffres triangle à droite de la position inititiale6)

        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                If triangle2_4.Top - ctrl.Top <= 10 And triangle2_4.Top - ctrl.Top >= -10 And triangle2_4.Left - (ctrl.Left - 30) <= 10 And triangle2_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_4.Top = ctrl.Top
                                        triangle2_4.Left = ctrl.Left - 30
                                        triangle2_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle2_4.Top = triangle2_1.Top
                                        triangle2_4.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next


            'recherche nouveau chiffre triangle a droite de la position 6)
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_4.Left - 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle2_4.Top = triangle2_1.Top
                                            triangle2_4.Left = triangle2_1.Left
                                            triangle2_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next

                Next

            End If

            'recherche  autre chiffre triangle en-dessous de la position 6
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle2_4.Top - 53 = ctrl3.Top And triangle2_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle2_4.Top = triangle2_1.Top
                                            triangle2_4.Left = triangle2_1.Left
                                            triangle2_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next

                Next

            End If
            'remise à 0 à chaque pose des triangles verts
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.Name <> "triangle2_4" Then
                                    triangle2_4.Enabled = True
                                    triangle2_4.Top = triangle2_1.Top
                                    triangle2_4.Left = triangle2_1.Left
                                    triangle2_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' appel form 2 si solution trouvée

            If trg2 = 1 Then

                Dim Formulaire2 As New calculseul

                With Formulaire2
                    .Show()
                    Timer2.Enabled = True
                    valide.Text = "1"
                    If operation = 1 Then
                        Formulaire2.chiffre1.Text = chiffre2g
                        Formulaire2.chiffre2.Text = chiffre1d
                        Formulaire2.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            Formulaire2.chiffre1.Text = chiffre2g
                            Formulaire2.chiffre2.Text = chiffre1d
                        Else
                            Formulaire2.chiffre1.Text = chiffre1d
                            Formulaire2.chiffre2.Text = chiffre2g
                        End If
                        Formulaire2.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Formulaire2.chiffre1.Text = chiffre2g
                            Formulaire2.chiffre2.Text = chiffre1d
                        Else
                            Formulaire2.chiffre1.Text = chiffre1d
                            Formulaire2.chiffre2.Text = chiffre2g
                        End If
                        Formulaire2.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2g > chiffre1d Then
                            Formulaire2.chiffre1.Text = chiffre2g
                            Formulaire2.chiffre2.Text = chiffre1d
                        Else
                            Formulaire2.chiffre1.Text = chiffre1d
                            Formulaire2.chiffre2.Text = chiffre2g
                        End If
                        Formulaire2.signe1.Text = ":"
                    End If
                    If trd2 = 1 Then
                        If operation = 1 Then
                            Formulaire2.chiffre3.Text = chiffre3d
                            Formulaire2.chiffre4.Text = chiffre1g
                            Formulaire2.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                Formulaire2.chiffre3.Text = chiffre3d
                                Formulaire2.chiffre4.Text = chiffre1g
                            Else
                                Formulaire2.chiffre3.Text = chiffre1g
                                Formulaire2.chiffre4.Text = chiffre3d
                            End If
                            Formulaire2.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                Formulaire2.chiffre3.Text = chiffre3d
                                Formulaire2.chiffre4.Text = chiffre1g
                            Else
                                Formulaire2.chiffre3.Text = chiffre1g
                                Formulaire2.chiffre4.Text = chiffre3d
                            End If
                            Formulaire2.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                Formulaire2.chiffre3.Text = chiffre3d
                                Formulaire2.chiffre4.Text = chiffre1g
                            Else
                                Formulaire2.chiffre3.Text = chiffre1g
                                Formulaire2.chiffre4.Text = chiffre3d
                            End If
                            Formulaire2.signe2.Text = ":"
                        End If
                    End If
                    If trh2 = 1 Then
                        If operation = 1 Then
                            Formulaire2.chiffre5.Text = chiffre4b
                            Formulaire2.chiffre6.Text = chiffre1h
                            Formulaire2.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                Formulaire2.chiffre5.Text = chiffre4b
                                Formulaire2.chiffre6.Text = chiffre1h
                            Else
                                Formulaire2.chiffre5.Text = chiffre1h
                                Formulaire2.chiffre6.Text = chiffre4b
                            End If
                            Formulaire2.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                Formulaire2.chiffre5.Text = chiffre4b
                                Formulaire2.chiffre6.Text = chiffre1h
                            Else
                                Formulaire2.chiffre5.Text = chiffre1h
                                Formulaire2.chiffre6.Text = chiffre4b
                            End If
                            Formulaire2.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4b > chiffre1h Then
                                Formulaire2.chiffre5.Text = chiffre4b
                                Formulaire2.chiffre6.Text = chiffre1h
                            Else
                                Formulaire2.chiffre5.Text = chiffre1h
                                Formulaire2.chiffre6.Text = chiffre4b
                            End If
                            Formulaire2.signe3.Text = ":"
                        End If
                    End If

                    If trd2 = 0 Then
                        Formulaire2.chiffre3.Text = "/"
                        Formulaire2.chiffre4.Text = "/"
                        Formulaire2.resultat2.Text = "/"
                        Formulaire2.resultat2.Enabled = False
                    End If
                    If trh2 = 0 Then
                        Formulaire2.chiffre5.Text = "/"
                        Formulaire2.chiffre6.Text = "/"
                        Formulaire2.resultat3.Text = "/"
                        Formulaire2.resultat3.Enabled = False
                    End If


                    If trd2 = 0 And trh2 = 0 Then
                        Formulaire2.total.Text = "/"
                        Formulaire2.total.Enabled = False
                    End If
                    If chiffremultiple = 1 Then
                        Formulaire2.m1.Text = nombrechiffre & " x"
                        Formulaire2.m2.Text = nombrechiffre & " x"
                        If trd2 = 1 Then
                            Formulaire2.m3.Text = nombrechiffre & " x"
                            Formulaire2.m4.Text = nombrechiffre & " x"
                        End If
                        If trh2 = 1 Then
                            Formulaire2.m5.Text = nombrechiffre & " x"
                            Formulaire2.m6.Text = nombrechiffre & " x"
                        End If
                    End If

                End With
            End If
        End If


        ' SECOND CHIFFRES V3
        If trg1 = 0 And trg2 = 0 Then
            ' recherche des chiffres triangle a droite de la position 2ms
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                If triangle2_4.Top - ctrl.Top - 53 <= 10 And triangle2_4.Top - ctrl.Top - 53 >= -10 And triangle2_4.Left - ctrl.Left <= 10 And triangle2_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle2_4.Top = ctrl.Top + 53
                                        triangle2_4.Left = ctrl.Left

                                        triangle2_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_4.Top = triangle2_1.Top
                                        triangle2_4.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next

            Next


            'recherche nouveau chiffre triangle a droite de la position 2ms
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_4.Left - 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle2_4.Top = triangle2_1.Top
                                            triangle2_4.Left = triangle2_1.Left
                                            triangle2_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next

                Next

            End If
            'recherche  autre chiffre triangle en-dessous de la position 2ms
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle2_4.Left + 30 = ctrl3.Left And triangle2_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle2_4.Top = triangle2_1.Top
                                            triangle2_4.Left = triangle2_1.Left
                                            triangle2_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next

                Next

            End If
            'remise à un triangle vert de la 2EME ligne
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.Name <> "triangle2_4" Then
                                    triangle2_4.Enabled = True
                                    triangle2_4.Top = triangle2_1.Top
                                    triangle2_4.Left = triangle2_1.Left
                                    triangle2_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next

            Next


            ' appel form 2 si solution trouvée

            If trg3 = 1 Then

                Dim Formulaire2 As New calculseul

                With Formulaire2
                    .Show()
                    Timer2.Enabled = True
                    valide.Text = "1"
                    If operation = 1 Then
                        Formulaire2.chiffre1.Text = chiffre2b
                        Formulaire2.chiffre2.Text = chiffre1h
                        Formulaire2.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            Formulaire2.chiffre1.Text = chiffre2b
                            Formulaire2.chiffre2.Text = chiffre1h
                        Else
                            Formulaire2.chiffre1.Text = chiffre1h
                            Formulaire2.chiffre2.Text = chiffre2b
                        End If
                        Formulaire2.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Formulaire2.chiffre1.Text = chiffre2b
                            Formulaire2.chiffre2.Text = chiffre1h
                        Else
                            Formulaire2.chiffre1.Text = chiffre1h
                            Formulaire2.chiffre2.Text = chiffre2b
                        End If
                        Formulaire2.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            Formulaire2.chiffre1.Text = chiffre2b
                            Formulaire2.chiffre2.Text = chiffre1h
                        Else
                            Formulaire2.chiffre1.Text = chiffre1h
                            Formulaire2.chiffre2.Text = chiffre2b
                        End If
                        Formulaire2.signe1.Text = ":"
                    End If


                    If trd3 = 1 Then
                        If operation = 1 Then
                            Formulaire2.chiffre3.Text = chiffre3d
                            Formulaire2.chiffre4.Text = chiffre1g
                            Formulaire2.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                Formulaire2.chiffre3.Text = chiffre3d
                                Formulaire2.chiffre4.Text = chiffre1g
                            Else
                                Formulaire2.chiffre3.Text = chiffre1g
                                Formulaire2.chiffre4.Text = chiffre3d
                            End If
                            Formulaire2.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                Formulaire2.chiffre3.Text = chiffre3d
                                Formulaire2.chiffre4.Text = chiffre1g
                            Else
                                Formulaire2.chiffre3.Text = chiffre1g
                                Formulaire2.chiffre4.Text = chiffre3d
                            End If
                            Formulaire2.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                Formulaire2.chiffre3.Text = chiffre3d
                                Formulaire2.chiffre4.Text = chiffre1g
                            Else
                                Formulaire2.chiffre3.Text = chiffre1g
                                Formulaire2.chiffre4.Text = chiffre3d
                            End If
                            Formulaire2.signe2.Text = ":"
                        End If
                    End If
                    If trh3 = 1 Then
                        If operation = 1 Then
                            Formulaire2.chiffre5.Text = chiffre4g
                            Formulaire2.chiffre6.Text = chiffre1d
                            Formulaire2.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                Formulaire2.chiffre5.Text = chiffre4g
                                Formulaire2.chiffre6.Text = chiffre1d
                            Else
                                Formulaire2.chiffre5.Text = chiffre1d
                                Formulaire2.chiffre6.Text = chiffre4g
                            End If
                            Formulaire2.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                Formulaire2.chiffre5.Text = chiffre4g
                                Formulaire2.chiffre6.Text = chiffre1d
                            Else
                                Formulaire2.chiffre5.Text = chiffre1d
                                Formulaire2.chiffre6.Text = chiffre4g
                            End If
                            Formulaire2.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                Formulaire2.chiffre5.Text = chiffre4g
                                Formulaire2.chiffre6.Text = chiffre1d
                            Else
                                Formulaire2.chiffre5.Text = chiffre1d
                                Formulaire2.chiffre6.Text = chiffre4g
                            End If
                            Formulaire2.signe3.Text = ":"
                        End If
                    End If
                    If trd3 = 0 Then
                        Formulaire2.chiffre3.Text = "/"
                        Formulaire2.chiffre4.Text = "/"
                        Formulaire2.resultat2.Text = "/"
                        Formulaire2.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        Formulaire2.chiffre5.Text = "/"
                        Formulaire2.chiffre6.Text = "/"
                        Formulaire2.resultat3.Text = "/"
                        Formulaire2.resultat3.Enabled = False
                    End If

                    If trd3 = 0 And trh3 = 0 Then
                        Formulaire2.total.Text = "/"
                        Formulaire2.total.Enabled = False
                    End If

                    If chiffremultiple = 1 Then
                        Formulaire2.m1.Text = nombrechiffre & " x"
                        Formulaire2.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            Formulaire2.m3.Text = nombrechiffre & " x"
                            Formulaire2.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            Formulaire2.m5.Text = nombrechiffre & " x"
                            Formulaire2.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End With
            End If

        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_4.Top = triangle2_1.Top
            triangle2_4.Left = triangle2_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
