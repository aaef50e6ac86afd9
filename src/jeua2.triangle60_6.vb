Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles release of tile triangle60_6. It tries three placements in order (right of, left of,
    ''' below a placed tile), stops at the first that snaps, checks the other neighbours of the new
    ''' cell, and opens a calculseul exercise with one row per touching pair.
    ''' </summary>
    Private Sub triangle60_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_6.MouseUpEvent
        ' Right button hides this tile and shows triangle60_1 in front; the placement checks below
        ' do not run afterwards.
        If e.button = 2 Then
            triangle60_6.Visible = False
            triangle60_1.Visible = True
            triangle60_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep their values between calls
        ' and must be cleared on every release; a flag left at 1 from an earlier drop would add a
        ' row for a neighbour that is not there.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The three numbers on this tile, set again on each release; every pass pairs one of them
        ' with the number read from the neighbour it touches.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 7
        ' Scans names triangle1_1 to triangle61_5 with odd suffixes only; each name is looked up
        ' among Panel1's controls, and names with no control are skipped.
        For a = 1 To 61 'de *triangle1_1 à *triangle61_61
            For b = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as neighbours, and only while the tile's Top
                        ' is above socle1's Top by at least one tile height. Lower drops cannot
                        ' snap in any pass and end up back at triangle60_1's position.
                        If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then 'le *triangle n'est pas cliquable et il est en dessous du socle
                            ' Mid from position 9 drops the eight letters of "triangle", e.g.
                            ' "triangle12_3" gives "coul12_3d". The same key is passed to
                            ' chiffrage() through chiffre below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test: the drop must be within 10 px both ways of the cell 30 px
                            ' right of ctrl. Example: ctrl at Left 100, Top 200 and a drop at Left
                            ' 137, Top 195 give offsets 7 and -5, so the tile snaps to Left 130,
                            ' Top 200.
                            If triangle60_6.Top - ctrl.Top <= 10 And triangle60_6.Top - ctrl.Top >= -10 And triangle60_6.Left - (ctrl.Left + 30) <= 10 And triangle60_6.Left - (ctrl.Left + 30) >= -10 Then ' *triangle est placé au bon endroit
                                ' With a "d" key any of 1 to 4 is accepted; a "g" key accepts only
                                ' 2 or 4 and a "b" key only 3 or 4. Any other value sends the tile
                                ' back.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The neighbour checks below compare coordinates with = and
                                    ' depend on this exact position.
                                    triangle60_6.Top = ctrl.Top
                                    triangle60_6.Left = ctrl.Left + 30
                                    ' Enabled = False is what marks a tile as placed. Every
                                    ' neighbour search accepts only disabled tiles, and every
                                    ' rejection after this point sets it back to True.
                                    triangle60_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected on the first neighbour: the tile returns to
                                    ' triangle60_1's position and the handler ends, so no window
                                    ' opens and the counter is unchanged.
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for the first pass: a placed tile exactly 30 px to the right of the
        ' snapped tile, read through its "g" key.
        If trg1 = 1 Then 'si un triangle a été placé en formant un 60 avec un autre triangle à sa gauche
            For c = 1 To 61 'de *triangle1_1 à *triangle61_61
                For d = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'le 2ème *triangle n'est pas cliquable
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the tile was just snapped onto
                                ' ctrl's coordinates above; a raw drop position would rarely line
                                ' up to the pixel.
                                If triangle60_6.Left + 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then 'nouveau triangle est placé à la droite du 2ème triangle
                                    If couleur = 2 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was already snapped and disabled, so it is
                                        ' re-enabled as well as moved back; otherwise later
                                        ' searches would treat it as a placed tile at the spare
                                        ' position.
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        triangle60_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour: a placed tile exactly 53 px above with the same Left, read through its
        ' "b" key. Example: a snapped Top of 253 needs a tile at Top 200.
        If trg1 = 1 Then 'si un triangle a été placé en formant un 60 avec un autre triangle en haut
            For f = 1 To 61 'de *triangle1_1 à *triangle61_61
                For g = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'le 3ème *triangle n'est pas cliquable
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle60_6.Top - 53 = ctrl3.Top And triangle60_6.Left = ctrl3.Left Then ' nouveau triangle est placé en dessous du 3ème triangle
                                    If couleur = 3 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        triangle60_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Runs whether or not a snap happened. A disabled even-suffix tile at exactly the same Top
        ' and Left means the drop landed on an occupied cell, so the tile goes back and the
        ' handler ends before any window opens or the counter moves.
        For h = 1 To 61 'de *triangle1_1 à *triangle61_61
            For i = 2 To 6 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle60_6 is itself one of the scanned names (60_6) and is
                            ' disabled after a snap, so without the name test it would collide
                            ' with itself and always be sent back.
                            If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then ' nouveau triangle est déplacé sur un triangle
                                triangle60_6.Enabled = True
                                triangle60_6.Top = triangle60_1.Top
                                triangle60_6.Left = triangle60_1.Left
                                triangle60_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One exercise window per successful drop. Row 1 pairs chiffre2d with chiffre1g, row 2
        ' chiffre3g with chiffre1d, row 3 chiffre4b with chiffre1h.
        If trg1 = 1 Then 'si un 60 a été formé
            Dim estim60 As calculseul
            estim60 = New calculseul()
            estim60.Show()
            If operation = 1 Then 'si addition 
                estim60.chiffre1.Text = chiffre2d
                estim60.chiffre2.Text = chiffre1g
                estim60.signe1.Text = "+"
            ElseIf operation = 2 Then 'sinon, si soustraction
                ' The larger number goes first so the difference is not negative, e.g. 3 and 7
                ' show as 7 - 3; equal numbers take the Else branch with no visible change.
                If chiffre2d > chiffre1g Then 'on prépare le chiffre le plus grand
                    estim60.chiffre1.Text = chiffre2d
                    estim60.chiffre2.Text = chiffre1g
                Else
                    estim60.chiffre1.Text = chiffre1g
                    estim60.chiffre2.Text = chiffre2d
                End If
                estim60.signe1.Text = "-"
            ElseIf operation = 3 Then 'sinon, si multiplication
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd() is in [0, 1), so Rnd() * 2 + 1 is in [1, 3) and Int gives 1 or 2: the two
                ' factors are shown in either order.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    estim60.chiffre1.Text = chiffre2d
                    estim60.chiffre2.Text = chiffre1g
                Else
                    estim60.chiffre1.Text = chiffre1g
                    estim60.chiffre2.Text = chiffre2d
                End If
                estim60.signe1.Text = "x"
            ElseIf operation = 4 Then 'ou sinon, si division!
                ' Larger number first, as for subtraction, e.g. 4 and 12 show as 12 : 4.
                If chiffre2d > chiffre1g Then 'on prépare le chiffre le plus grand
                    estim60.chiffre1.Text = chiffre2d
                    estim60.chiffre2.Text = chiffre1g
                Else
                    estim60.chiffre1.Text = chiffre1g
                    estim60.chiffre2.Text = chiffre2d
                End If
                estim60.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the second neighbour matched; otherwise it is blanked with
            ' "/" further down.
            If trd1 = 1 Then
                If operation = 1 Then 'si addition 
                    estim60.chiffre3.Text = chiffre3g
                    estim60.chiffre4.Text = chiffre1d
                    estim60.signe2.Text = "+"
                ElseIf operation = 2 Then 'sinon, si soustraction
                    If chiffre3g > chiffre1d Then 'on prépare le chiffre le plus grand
                        estim60.chiffre3.Text = chiffre3g
                        estim60.chiffre4.Text = chiffre1d
                    Else
                        estim60.chiffre3.Text = chiffre1d
                        estim60.chiffre4.Text = chiffre3g
                    End If
                    estim60.signe2.Text = "-"
                ElseIf operation = 3 Then 'sinon, si multiplication
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        estim60.chiffre3.Text = chiffre3g
                        estim60.chiffre4.Text = chiffre1d
                    Else
                        estim60.chiffre3.Text = chiffre1d
                        estim60.chiffre4.Text = chiffre3g
                    End If
                    estim60.signe2.Text = "x"
                ElseIf operation = 4 Then 'ou sinon, si division!
                    If chiffre3g > chiffre1d Then 'on prépare le chiffre le plus grand
                        estim60.chiffre3.Text = chiffre3g
                        estim60.chiffre4.Text = chiffre1d
                    Else
                        estim60.chiffre3.Text = chiffre1d
                        estim60.chiffre4.Text = chiffre3g
                    End If
                    estim60.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then
                If operation = 1 Then 'si addition 
                    estim60.chiffre5.Text = chiffre4b
                    estim60.chiffre6.Text = chiffre1h
                    estim60.signe3.Text = "+"
                ElseIf operation = 2 Then 'sinon, si soustraction
                    If chiffre4b > chiffre1h Then 'on prépare le chiffre le plus grand
                        estim60.chiffre5.Text = chiffre4b
                        estim60.chiffre6.Text = chiffre1h
                    Else
                        estim60.chiffre5.Text = chiffre1h
                        estim60.chiffre6.Text = chiffre4b
                    End If
                    estim60.signe3.Text = "-"
                ElseIf operation = 3 Then 'sinon, si multiplication
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        estim60.chiffre5.Text = chiffre4b
                        estim60.chiffre6.Text = chiffre1h
                    Else
                        estim60.chiffre5.Text = chiffre1h
                        estim60.chiffre6.Text = chiffre4b
                    End If
                    estim60.signe3.Text = "x"
                ElseIf operation = 4 Then 'ou sinon, si division!
                    If chiffre4b > chiffre1h Then 'on prépare le chiffre le plus grand
                        estim60.chiffre5.Text = chiffre4b
                        estim60.chiffre6.Text = chiffre1h
                    Else
                        estim60.chiffre5.Text = chiffre1h
                        estim60.chiffre6.Text = chiffre4b
                    End If
                    estim60.signe3.Text = ":"
                End If
            End If

            ' Unused rows show "/" and their answer box is disabled.
            If trd1 = 0 Then
                estim60.chiffre3.Text = "/"
                estim60.chiffre4.Text = "/"
                estim60.resultat2.Text = "/"
                estim60.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                estim60.chiffre5.Text = "/"
                estim60.chiffre6.Text = "/"
                estim60.resultat3.Text = "/"
                estim60.resultat3.Enabled = False
            End If

            ' With only row 1 in use there is nothing to add up, so the total box is blanked and
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                estim60.total.Text = "/"
                estim60.total.Enabled = False
            End If
            ' Prefixes each used row with nombrechiffre, e.g. a nombrechiffre of 3 gives "3 x";
            ' rows blanked with "/" get no prefix.
            If chiffremultiple = 1 Then
                estim60.m1.Text = nombrechiffre & " x"
                estim60.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    estim60.m3.Text = nombrechiffre & " x"
                    estim60.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    estim60.m5.Text = nombrechiffre & " x"
                    estim60.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second pass, tried only when nothing snapped in the first: the tile snaps 30 px to the
        ' left of a placed tile, read through that tile's "g" key.
        If trg1 = 0 Then 'si un 60 n'a pas été formé à la droite de *triangle_., on vérifie celui de la gauche
            For a = 1 To 61 'de *triangle1_1 à *triangle61_61
                For b = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then 'le *triangle n'est pas cliquable et il est en dessous du socle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and a drop at Left 75, Top
                                ' 208 give offsets 5 and 8, so the tile snaps to Left 70, Top 200.
                                If triangle60_6.Top - ctrl.Top <= 10 And triangle60_6.Top - ctrl.Top >= -10 And triangle60_6.Left - (ctrl.Left - 30) <= 10 And triangle60_6.Left - (ctrl.Left - 30) >= -10 Then ' *triangle est placé au bon endroit
                                    If couleur = 2 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_6.Top = ctrl.Top
                                        triangle60_6.Left = ctrl.Left - 30
                                        triangle60_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this pass and is not cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then 'si un triangle a été placé en formant un 60 avec un autre triangle à sa droite
                For c = 1 To 61 'de *triangle1_1 à *triangle61_61
                    For d = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'le 2ème *triangle n'est pas cliquable
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Second neighbour here is a placed tile exactly 30 px to the
                                    ' left, read through its "d" key; the third is 53 px above, as
                                    ' in the first pass.
                                    If triangle60_6.Left - 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then 'nouveau triangle est placé à la gauche du 2ème triangle
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then 'si un triangle a été placé en formant un 60 avec un autre triangle en haut
                For f = 1 To 61 'de *triangle1_1 à *triangle61_61
                    For g = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'le *triangle n'est pas cliquable
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle60_6.Top - 53 = ctrl3.Top And triangle60_6.Left = ctrl3.Left Then ' nouveau triangle est placé en dessous du 3ème triangle
                                        If couleur = 3 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupied-cell check as after the first pass; it ends the handler before the
            ' window opens.
            For h = 1 To 61 'de *triangle1_1 à *triangle61_61
                For i = 2 To 6 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then ' nouveau triangle est déplacé sur un triangle
                                    triangle60_6.Enabled = True
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    triangle60_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Pairs for this pass: chiffre2g with chiffre1d, chiffre3d with chiffre1g, chiffre4b
            ' with chiffre1h; the row rules match the first pass.
            If trg2 = 1 Then 'si un 60 a été formé
                Dim estim60d As calculseul
                estim60d = New calculseul()
                estim60d.Show()

                If operation = 1 Then 'si addition 
                    estim60d.chiffre1.Text = chiffre2g
                    estim60d.chiffre2.Text = chiffre1d
                    estim60d.signe1.Text = "+"
                ElseIf operation = 2 Then 'sinon, si soustraction
                    If chiffre2g > chiffre1d Then 'on prépare le chiffre le plus grand
                        estim60d.chiffre1.Text = chiffre2g
                        estim60d.chiffre2.Text = chiffre1d
                    Else
                        estim60d.chiffre1.Text = chiffre1d
                        estim60d.chiffre2.Text = chiffre2g
                    End If
                    estim60d.signe1.Text = "-"
                ElseIf operation = 3 Then 'sinon, si multiplication
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        estim60d.chiffre1.Text = chiffre2g
                        estim60d.chiffre2.Text = chiffre1d
                    Else
                        estim60d.chiffre1.Text = chiffre1d
                        estim60d.chiffre2.Text = chiffre2g
                    End If
                    estim60d.signe1.Text = "x"
                ElseIf operation = 4 Then 'ou sinon, si division!
                    If chiffre2g > chiffre1d Then 'on prépare le chiffre le plus grand
                        estim60d.chiffre1.Text = chiffre2g
                        estim60d.chiffre2.Text = chiffre1d
                    Else
                        estim60d.chiffre1.Text = chiffre1d
                        estim60d.chiffre2.Text = chiffre2g
                    End If
                    estim60d.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then 'si addition 
                        estim60d.chiffre3.Text = chiffre3d
                        estim60d.chiffre4.Text = chiffre1g
                        estim60d.signe2.Text = "+"
                    ElseIf operation = 2 Then 'sinon, si soustraction
                        If chiffre3d > chiffre1g Then 'on prépare le chiffre le plus grand
                            estim60d.chiffre3.Text = chiffre3d
                            estim60d.chiffre4.Text = chiffre1g
                        Else
                            estim60d.chiffre3.Text = chiffre1g
                            estim60d.chiffre4.Text = chiffre3d
                        End If
                        estim60d.signe2.Text = "-"
                    ElseIf operation = 3 Then 'sinon, si multiplication
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            estim60d.chiffre3.Text = chiffre3d
                            estim60d.chiffre4.Text = chiffre1g
                        Else
                            estim60d.chiffre3.Text = chiffre1g
                            estim60d.chiffre4.Text = chiffre3d
                        End If
                        estim60d.signe2.Text = "x"
                    ElseIf operation = 4 Then 'ou sinon, si division!
                        If chiffre3d > chiffre1g Then 'on prépare le chiffre le plus grand
                            estim60d.chiffre3.Text = chiffre3d
                            estim60d.chiffre4.Text = chiffre1g
                        Else
                            estim60d.chiffre3.Text = chiffre1g
                            estim60d.chiffre4.Text = chiffre3d
                        End If
                        estim60d.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then 'si addition 
                        estim60d.chiffre5.Text = chiffre4b
                        estim60d.chiffre6.Text = chiffre1h
                        estim60d.signe3.Text = "+"
                    ElseIf operation = 2 Then 'sinon, si soustraction
                        If chiffre4b > chiffre1h Then 'on prépare le chiffre le plus grand
                            estim60d.chiffre5.Text = chiffre4b
                            estim60d.chiffre6.Text = chiffre1h
                        Else
                            estim60d.chiffre5.Text = chiffre1h
                            estim60d.chiffre6.Text = chiffre4b
                        End If
                        estim60d.signe3.Text = "-"
                    ElseIf operation = 3 Then 'sinon, si multiplication
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            estim60d.chiffre5.Text = chiffre4b
                            estim60d.chiffre6.Text = chiffre1h
                        Else
                            estim60d.chiffre5.Text = chiffre1h
                            estim60d.chiffre6.Text = chiffre4b
                        End If
                        estim60d.signe3.Text = "x"
                    ElseIf operation = 4 Then 'ou sinon, si division!
                        If chiffre4b > chiffre1h Then 'on prépare le chiffre le plus grand
                            estim60d.chiffre5.Text = chiffre4b
                            estim60d.chiffre6.Text = chiffre1h
                        Else
                            estim60d.chiffre5.Text = chiffre1h
                            estim60d.chiffre6.Text = chiffre4b
                        End If
                        estim60d.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    estim60d.chiffre3.Text = "/"
                    estim60d.chiffre4.Text = "/"
                    estim60d.resultat2.Text = "/"
                    estim60d.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    estim60d.chiffre5.Text = "/"
                    estim60d.chiffre6.Text = "/"
                    estim60d.resultat3.Text = "/"
                    estim60d.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    estim60d.total.Text = "/"
                    estim60d.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    estim60d.m1.Text = nombrechiffre & " x"
                    estim60d.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        estim60d.m3.Text = nombrechiffre & " x"
                        estim60d.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        estim60d.m5.Text = nombrechiffre & " x"
                        estim60d.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third pass, tried only when neither side snapped: the tile snaps 53 px below a placed
        ' tile, read through that tile's "b" key.
        If trg1 = 0 And trg2 = 0 Then 'si rien n'a été placé à droite puis à gauche, on vérifie en dessous
            For a = 1 To 61 'de *triangle1_1 à *triangle61_61
                For b = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then 'le *triangle n'est pas cliquable et il est en dessous du socle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and a drop at Left 95, Top
                                ' 258 give offsets 5 and -5, so the tile snaps to Left 100, Top
                                ' 253.
                                If triangle60_6.Top - ctrl.Top - 53 <= 10 And triangle60_6.Top - ctrl.Top - 53 >= -10 And triangle60_6.Left - ctrl.Left <= 10 And triangle60_6.Left - ctrl.Left >= -10 Then ' *triangle est placé au bon endroit
                                    If couleur = 3 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle60_6.Top = ctrl.Top + 53
                                        triangle60_6.Left = ctrl.Left
                                        triangle60_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour: a placed tile exactly 30 px to the left, "d" key; third: exactly
            ' 30 px to the right, "g" key.
            If trg3 = 1 Then 'si un triangle a été placé en formant un 60 avec un autre triangle à sa droite
                For c = 1 To 61 'de *triangle1_1 à *triangle61_61
                    For d = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'le 2ème *triangle n'est pas cliquable
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle60_6.Left - 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then 'nouveau triangle est placé à la gauche du 2ème triangle
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then 'si un triangle a été placé en formant un 60 avec un autre triangle à sa gauche
                For f = 1 To 61 'de *triangle1_1 à *triangle61_61
                    For g = 1 To 5 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'le 3ème *triangle n'est pas cliquable
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle60_6.Left + 30 = ctrl3.Left And triangle60_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'on vérifie si les chiffres sont corrects
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            For h = 1 To 61 'de *triangle1_1 à *triangle61_61
                For i = 2 To 6 Step 2 'on vérifie seulement les triangles correspondant à une solution juste
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then ' nouveau triangle est déplacé sur un triangle
                                    triangle60_6.Enabled = True
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    triangle60_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Pairs for this pass: chiffre2b with chiffre1h, chiffre3d with chiffre1g, chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then 'si un 60 a été formé
                Dim estim60h As calculseul
                estim60h = New calculseul()
                estim60h.Show()
                If operation = 1 Then 'si addition 
                    estim60h.chiffre1.Text = chiffre2b
                    estim60h.chiffre2.Text = chiffre1h
                    estim60h.signe1.Text = "+"
                ElseIf operation = 2 Then 'sinon, si soustraction
                    If chiffre2b > chiffre1h Then 'on prépare le chiffre le plus grand
                        estim60h.chiffre1.Text = chiffre2b
                        estim60h.chiffre2.Text = chiffre1h
                    Else
                        estim60h.chiffre1.Text = chiffre1h
                        estim60h.chiffre2.Text = chiffre2b
                    End If
                    estim60h.signe1.Text = "-"
                ElseIf operation = 3 Then 'sinon, si multiplication
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        estim60h.chiffre1.Text = chiffre2b
                        estim60h.chiffre2.Text = chiffre1h
                    Else
                        estim60h.chiffre1.Text = chiffre1h
                        estim60h.chiffre2.Text = chiffre2b
                    End If
                    estim60h.signe1.Text = "x"
                ElseIf operation = 4 Then 'ou sinon, si division!
                    If chiffre2b > chiffre1h Then 'on prépare le chiffre le plus grand
                        estim60h.chiffre1.Text = chiffre2b
                        estim60h.chiffre2.Text = chiffre1h
                    Else
                        estim60h.chiffre1.Text = chiffre1h
                        estim60h.chiffre2.Text = chiffre2b
                    End If
                    estim60h.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then 'si addition 
                        estim60h.chiffre3.Text = chiffre3d
                        estim60h.chiffre4.Text = chiffre1g
                        estim60h.signe2.Text = "+"
                    ElseIf operation = 2 Then 'sinon, si soustraction
                        If chiffre3d > chiffre1g Then 'on prépare le chiffre le plus grand
                            estim60h.chiffre3.Text = chiffre3d
                            estim60h.chiffre4.Text = chiffre1g
                        Else
                            estim60h.chiffre3.Text = chiffre1g
                            estim60h.chiffre4.Text = chiffre3d
                        End If
                        estim60h.signe2.Text = "-"
                    ElseIf operation = 3 Then 'sinon, si multiplication
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            estim60h.chiffre3.Text = chiffre3d
                            estim60h.chiffre4.Text = chiffre1g
                        Else
                            estim60h.chiffre3.Text = chiffre1g
                            estim60h.chiffre4.Text = chiffre3d
                        End If
                        estim60h.signe2.Text = "x"
                    ElseIf operation = 4 Then 'ou sinon, si division!
                        If chiffre3d > chiffre1g Then 'on prépare le chiffre le plus grand
                            estim60h.chiffre3.Text = chiffre3d
                            estim60h.chiffre4.Text = chiffre1g
                        Else
                            estim60h.chiffre3.Text = chiffre1g
                            estim60h.chiffre4.Text = chiffre3d
                        End If
                        estim60h.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then 'si addition 
                        estim60h.chiffre5.Text = chiffre4g
                        estim60h.chiffre6.Text = chiffre1d
                        estim60h.signe3.Text = "+"
                    ElseIf operation = 2 Then 'sinon, si soustraction
                        If chiffre4g > chiffre1d Then 'on prépare le chiffre le plus grand
                            estim60h.chiffre5.Text = chiffre4g
                            estim60h.chiffre6.Text = chiffre1d
                        Else
                            estim60h.chiffre5.Text = chiffre1d
                            estim60h.chiffre6.Text = chiffre4g
                        End If
                        estim60h.signe3.Text = "-"
                    ElseIf operation = 3 Then 'sinon, si multiplication
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            estim60h.chiffre5.Text = chiffre4g
                            estim60h.chiffre6.Text = chiffre1d
                        Else
                            estim60h.chiffre5.Text = chiffre1d
                            estim60h.chiffre6.Text = chiffre4g
                        End If
                        estim60h.signe3.Text = "x"
                    ElseIf operation = 4 Then 'ou sinon, si division!
                        If chiffre4g > chiffre1d Then 'on prépare le chiffre le plus grand
                            estim60h.chiffre5.Text = chiffre4g
                            estim60h.chiffre6.Text = chiffre1d
                        Else
                            estim60h.chiffre5.Text = chiffre1d
                            estim60h.chiffre6.Text = chiffre4g
                        End If
                        estim60h.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    estim60h.chiffre3.Text = "/"
                    estim60h.chiffre4.Text = "/"
                    estim60h.resultat2.Text = "/"
                    estim60h.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    estim60h.chiffre5.Text = "/"
                    estim60h.chiffre6.Text = "/"
                    estim60h.resultat3.Text = "/"
                    estim60h.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    estim60h.total.Text = "/"
                    estim60h.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    estim60h.m1.Text = nombrechiffre & " x"
                    estim60h.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        estim60h.m3.Text = nombrechiffre & " x"
                        estim60h.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        estim60h.m5.Text = nombrechiffre & " x"
                        estim60h.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No pass snapped: the tile was never disabled and only needs to go back to triangle60_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_6.Top = triangle60_1.Top
            triangle60_6.Left = triangle60_1.Left
        End If
        ' The counter moves only on a snap that passed every check; each rejection leaves through
        ' Exit Sub before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
