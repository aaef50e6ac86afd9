Partial Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle3_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_6.MouseUpEvent

        If e.button = 2 Then
            triangle3_6.Visible = False
            triangle3_1.Visible = True
            triangle3_1.BringToFront()
            Exit Sub

        End If


        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 6


        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            If triangle3_6.Top - ctrl.Top <= 10 And triangle3_6.Top - ctrl.Top >= -10 And triangle3_6.Left - (ctrl.Left + 30) <= 10 And triangle3_6.Left - (ctrl.Left + 30) >= -10 Then

                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle3_6.Top = ctrl.Top
                                    triangle3_6.Left = ctrl.Left + 30
                                    triangle3_6.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_6.Left + 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        triangle3_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        If trg1 = 1 Then ' calcul trh1()

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle3_6.Top - 53 = ctrl3.Top And triangle3_6.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        triangle3_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        For h = 1 To 61 Step 1
            ' triangle nous permet de detecter si il a un triangle
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then

                                triangle3_6.Enabled = True
                                triangle3_6.Top = triangle3_1.Top
                                triangle3_6.Left = triangle3_1.Left
                                triangle3_6.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' calcul

        If trg1 = 1 Then

            Dim cs As New calculseul

            cs.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            If operation = 1 Then
                cs.chiffre1.Text = chiffre2d
                cs.chiffre2.Text = chiffre1g
                cs.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then ' on ne veut pas de résultat négatif
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If

                cs.signe1.Text = "-"
            ElseIf operation = 3 Then ' multiplication
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g

                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If

                cs.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then ' on ne veut pas de résultat négatif
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = ":"

            End If

            If trd1 = 1 Then

                If operation = 1 Then
                    cs.chiffre3.Text = chiffre3g
                    cs.chiffre4.Text = chiffre1d
                    cs.signe2.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If
                    cs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If

                    cs.signe2.Text = "x"

                ElseIf operation = 4 Then ' division
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If
                    cs.signe2.Text = ":"


                End If


            End If

            If trh1 = 1 Then

                If operation = 1 Then
                    cs.chiffre5.Text = chiffre4b
                    cs.chiffre6.Text = chiffre1h
                    cs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b
                    End If
                    cs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b
                    End If


                    cs.signe3.Text = "x"

                ElseIf operation = 4 Then ' division
                    If chiffre4b > chiffre1h Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b
                    End If

                    cs.signe3.Text = ":"

                End If
            End If

            If trd1 = 0 Then
                cs.chiffre3.Text = "/"
                cs.chiffre4.Text = "/"
                cs.resultat2.Text = "/"
                cs.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                cs.chiffre5.Text = "/"
                cs.chiffre6.Text = "/"
                cs.resultat3.Text = "/"
                cs.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then
                cs.total.Text = "/"
                cs.total.Enabled = False
            End If

            If chiffremultiple = 1 Then
                cs.m1.Text = nombrechiffre & " x"
                cs.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    cs.m3.Text = nombrechiffre & " x"
                    cs.m4.Text = nombrechiffre & " x"
                End If


                If trh1 = 1 Then
                    cs.m5.Text = nombrechiffre & " x"
                    cs.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle3_6.Top - ctrl.Top <= 10 And triangle3_6.Top - ctrl.Top >= -10 And triangle3_6.Left - (ctrl.Left - 30) <= 10 And triangle3_6.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle3_6.Top = ctrl.Top
                                        triangle3_6.Left = ctrl.Left - 30
                                        triangle3_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1


                                    Else

                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If


                    Next


                Next
            Next

            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle3_6.Left - 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            If trg2 = 1 Then ' calcul trh2()

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle3_6.Top - 53 = ctrl3.Top And triangle3_6.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else

                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            For h = 1 To 61 Step 1
                ' triangle nous permet de detecter si il a un triangle
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then

                                    triangle3_6.Enabled = True
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    triangle3_6.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' calcul

            If trg2 = 1 Then

                Dim ico As New calculseul

                ico.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ico.chiffre1.Text = chiffre2g
                    ico.chiffre2.Text = chiffre1d
                    ico.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then ' on ne veut pas de résultat négatif
                        ico.chiffre1.Text = chiffre2g
                        ico.chiffre2.Text = chiffre1d
                    Else
                        ico.chiffre1.Text = chiffre1d
                        ico.chiffre2.Text = chiffre2g
                    End If

                    ico.signe1.Text = "-"
                ElseIf operation = 3 Then ' multiplication

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ico.chiffre1.Text = chiffre2g
                        ico.chiffre2.Text = chiffre1d

                    Else
                        ico.chiffre1.Text = chiffre1d
                        ico.chiffre2.Text = chiffre2g
                    End If
                    ico.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then ' on ne veut pas de résultat négatif
                        ico.chiffre1.Text = chiffre2g
                        ico.chiffre2.Text = chiffre1d
                    Else
                        ico.chiffre1.Text = chiffre1d
                        ico.chiffre2.Text = chiffre2g
                    End If
                    ico.signe1.Text = ":"

                End If

                If trd2 = 1 Then


                    If operation = 1 Then
                        ico.chiffre3.Text = chiffre3d
                        ico.chiffre4.Text = chiffre1g
                        ico.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ico.chiffre3.Text = chiffre3d
                            ico.chiffre4.Text = chiffre1g
                        Else
                            ico.chiffre3.Text = chiffre1g
                            ico.chiffre4.Text = chiffre3d
                        End If
                        ico.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ico.chiffre3.Text = chiffre3d
                            ico.chiffre4.Text = chiffre1g
                        Else
                            ico.chiffre3.Text = chiffre1g
                            ico.chiffre4.Text = chiffre3d

                        End If
                        ico.signe2.Text = "x"

                    ElseIf operation = 4 Then ' division
                        If chiffre3d > chiffre1g Then ' on ne veut pas de résultat négatif
                            ico.chiffre3.Text = chiffre3d
                            ico.chiffre4.Text = chiffre1g
                        Else
                            ico.chiffre3.Text = chiffre1g
                            ico.chiffre4.Text = chiffre3d
                        End If
                        ico.signe2.Text = ":"

                    End If


                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        ico.chiffre5.Text = chiffre4b
                        ico.chiffre6.Text = chiffre1h
                        ico.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            ico.chiffre5.Text = chiffre4b
                            ico.chiffre6.Text = chiffre1h
                        Else
                            ico.chiffre5.Text = chiffre1h
                            ico.chiffre6.Text = chiffre4b
                        End If
                        ico.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ico.chiffre5.Text = chiffre4b
                            ico.chiffre6.Text = chiffre1h
                        Else
                            ico.chiffre5.Text = chiffre1h
                            ico.chiffre6.Text = chiffre4b
                        End If

                        ico.signe3.Text = "x"
                    ElseIf operation = 4 Then ' division
                        If chiffre4b > chiffre1h Then
                            ico.chiffre5.Text = chiffre4b
                            ico.chiffre6.Text = chiffre1h
                        Else
                            ico.chiffre5.Text = chiffre1h
                            ico.chiffre6.Text = chiffre4b
                        End If
                        ico.signe3.Text = ":"

                    End If
                End If

                If trd2 = 0 Then
                    ico.chiffre3.Text = "/"
                    ico.chiffre4.Text = "/"
                    ico.resultat2.Text = "/"
                    ico.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    ico.chiffre5.Text = "/"
                    ico.chiffre6.Text = "/"
                    ico.resultat3.Text = "/"
                    ico.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    ico.total.Text = "/"
                    ico.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    ico.m1.Text = nombrechiffre & " x"
                    ico.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        ico.m3.Text = nombrechiffre & " x"
                        ico.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        ico.m5.Text = nombrechiffre & " x"
                        ico.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                If triangle3_6.Top - ctrl.Top - 53 <= 10 And triangle3_6.Top - ctrl.Top - 53 >= -10 And triangle3_6.Left - ctrl.Left <= 10 And triangle3_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        triangle3_6.Top = ctrl.Top + 53
                                        triangle3_6.Left = ctrl.Left

                                        triangle3_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_6.Left - 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_6.Left + 30 = ctrl3.Left And triangle3_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else

                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If
            For h = 1 To 61 Step 1
                ' triangle nous permet de detecter si il a un triangle
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then

                                    triangle3_6.Enabled = True
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    triangle3_6.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' calcul

            If trg3 = 1 Then

                Dim dico As New calculseul

                dico.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    dico.chiffre1.Text = chiffre2b
                    dico.chiffre2.Text = chiffre1h
                    dico.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then ' on ne veut pas de résultat négatif
                        dico.chiffre1.Text = chiffre2b
                        dico.chiffre2.Text = chiffre1h
                    Else
                        dico.chiffre1.Text = chiffre1h
                        dico.chiffre2.Text = chiffre2b
                    End If
                    dico.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        dico.chiffre1.Text = chiffre2b
                        dico.chiffre2.Text = chiffre1h
                    Else
                        dico.chiffre1.Text = chiffre1h
                        dico.chiffre2.Text = chiffre2b
                    End If

                    dico.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then ' on ne veut pas de résultat négatif
                        dico.chiffre1.Text = chiffre2b
                        dico.chiffre2.Text = chiffre1h
                    Else
                        dico.chiffre1.Text = chiffre1h
                        dico.chiffre2.Text = chiffre2b
                    End If
                    dico.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        dico.chiffre3.Text = chiffre3d
                        dico.chiffre4.Text = chiffre1g
                        dico.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then ' on ne veut pas de résultat négatif
                            dico.chiffre3.Text = chiffre3d
                            dico.chiffre4.Text = chiffre1g
                        Else
                            dico.chiffre3.Text = chiffre1g
                            dico.chiffre4.Text = chiffre3d
                        End If
                        dico.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            dico.chiffre3.Text = chiffre3d
                            dico.chiffre4.Text = chiffre1g
                        Else
                            dico.chiffre3.Text = chiffre1g
                            dico.chiffre4.Text = chiffre3d
                        End If
                        dico.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then ' on ne veut pas de résultat négatif
                            dico.chiffre3.Text = chiffre3d
                            dico.chiffre4.Text = chiffre1g
                        Else
                            dico.chiffre3.Text = chiffre1g
                            dico.chiffre4.Text = chiffre3d
                        End If
                        dico.signe2.Text = (":")

                    End If

                End If

                If trh3 = 1 Then


                    If operation = 1 Then
                        dico.chiffre5.Text = chiffre4g
                        dico.chiffre6.Text = chiffre1d
                        dico.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then ' on ne veut pas de résultat négatif
                            dico.chiffre5.Text = chiffre4g
                            dico.chiffre6.Text = chiffre1d
                        Else
                            dico.chiffre5.Text = chiffre1d
                            dico.chiffre6.Text = chiffre4g
                        End If
                        dico.signe3.Text = "-"



                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            dico.chiffre5.Text = chiffre4g
                            dico.chiffre6.Text = chiffre1d
                        Else
                            dico.chiffre5.Text = chiffre1d
                            dico.chiffre6.Text = chiffre4g
                        End If
                        dico.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then ' on ne veut pas de résultat négatif
                            dico.chiffre5.Text = chiffre4g
                            dico.chiffre6.Text = chiffre1d
                        Else
                            dico.chiffre5.Text = chiffre1d
                            dico.chiffre6.Text = chiffre4g
                        End If
                        dico.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then
                    dico.chiffre3.Text = "/"
                    dico.chiffre4.Text = "/"
                    dico.resultat2.Text = "/"
                    dico.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    dico.chiffre5.Text = "/"
                    dico.chiffre6.Text = "/"
                    dico.resultat3.Text = "/"
                    dico.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    dico.total.Text = "/"
                    dico.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    dico.m1.Text = nombrechiffre & " x"
                    dico.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        dico.m3.Text = nombrechiffre & " x"
                        dico.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        dico.m5.Text = nombrechiffre & " x"
                        dico.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_6.Top = triangle3_1.Top
            triangle3_6.Left = triangle3_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
