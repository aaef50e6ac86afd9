' Handles the mouse release on the draggable piece triangle8_6. A right click swaps it for
' triangle8_1. A left release tries to glue it next to a piece already glued in Panel1 (Enabled =
' False), found by building names of the form triangle{n}_{k}. When a piece is found within
' tolerance, triangle8_6 snaps to exact coordinates and is disabled. Exact-offset searches then
' look for further glued neighbours, and each touching edge pairs a neighbour's side value with
' one of this piece's three values in a new calculseul window. The class-level couleur1 and
' chiffre are set before couleur_triangle and chiffrage are called, and couleur, chiffreg,
' chiffred and chiffreb are read right after, so that order must hold. A colour mismatch or an
' exact overlap sends the piece back to triangle8_1's position; a successful glue raises
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Three anchor cases are tried in a fixed order, each only if the earlier ones found nothing:
    ''' anchor on the left of the drop, anchor on the right, then anchor above. e.button values 1
    ''' and 2 are the ones this handler treats specially.
    ''' </summary>
    Private Sub triangle8_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_6.MouseUpEvent
' One window variable per anchor case; because the cases exclude each other through trg1, trg2 and
' trg3, at most one calculseul window is created per release.
Dim cal1 As calculseul
Dim cal2 As calculseul
Dim cal3 As calculseul


        ' After the swap the handler leaves, so the snapping below is not tried for triangle8_6.
        If e.button = 2 Then   '------------clique droit de la souris----------
            ' triangle8_1's Top and Left also serve as the home position: every rejection path
            ' below copies them back onto triangle8_6.
            triangle8_6.Visible = False
            triangle8_1.Visible = True
            triangle8_1.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then
            ' Only a left release clears _mouseDown; any button value other than 1 or 2 still runs
            ' the glue logic below without clearing it.
            _mouseDown = False
        End If


        ' These flags live outside the handler, so they must be reset on every release: trg1, trg2
        ' and trg3 record which anchor case matched, and the d and h flags record which extra
        ' neighbour was found for that case, deciding which window rows get filled.
        trg1 = 0        'réinitialisation des variables (triangle recollé ou non recollé, au milieu)
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values for this piece's g, d and h sides; they are the second operand of each pair
        ' and meet a neighbour's d, g and b side respectively, e.g. chiffre1g (1) always pairs
        ' with a d value.
        chiffre1g = 1   'mise en place des valeurs du triangle vert
        chiffre1d = 7
        chiffre1h = 2

        ' Anchor case 1: the piece was dropped about 30 px to the right of a glued piece. Only
        ' suffixes 1, 3 and 5 are searched, for numbers 1 to 61.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b  '  attrape le nom des triangles un par un
                ' Each of the 183 generated names is compared with every control in Panel1; a name
                ' with no matching control simply produces nothing.
                For Each ctrl In Panel1.Controls  '  étude de chaque controle de la feuille
                    If ctrl.Name = triangle Then

                        ' The height test accepts only drops whose Top lies higher than socle1's
                        ' top minus one triangle1_1 height, e.g. with socle1.Top 400 and a height
                        ' of 53 the piece must end with Top below 347.
                        If ctrl.Enabled = False And triangle8_6.Top < socle1.Top - triangle1_1.Height Then   ' triangle déja recollé
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives coul12_3d; the final letter chooses
                            ' which side of the candidate is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Both offsets must be within plus or minus 10 px. Example: candidate
                            ' at Left 100, Top 200 and a drop at Left 135, Top 195 gives 135 - 130
                            ' = 5 and 195 - 200 = -5, so the piece snaps to Left 130, Top 200.
                            If (triangle8_6.Top - ctrl.Top <= 10 And triangle8_6.Top - ctrl.Top >= -10) And (triangle8_6.Left - (ctrl.Left + 30) <= 10 And triangle8_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d-side contact accepts colours 2 or 4; the other sides accept
                                ' 1 or 4 for g and 3 or 4 for b, so colour 4 is accepted on every
                                ' side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' Only chiffred is read after chiffrage here, because the
                                    ' anchor's d side is the one touching this piece.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the anchor's exact coordinates is what allows
                                    ' the neighbour searches below to use = instead of a tolerance
                                    ' window.
                                    triangle8_6.Top = ctrl.Top  ' recollage sur le triangle de référence
                                    triangle8_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as glued, the same Enabled = False
                                    ' test the searches use to pick anchors. The loops do not stop
                                    ' at the first match, so later candidates are still compared
                                    ' with the snapped position.
                                    triangle8_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch with any in-range candidate returns the
                                    ' piece home and leaves at once, so the later cases, the
                                    ' window and the counter are all skipped.
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If

                Next

            Next
        Next

        ' Looks for a glued piece exactly 30 px to the right at the same Top; its g side must be
        ' colour 1 or 4. Example: piece snapped at Left 130 means the neighbour must be at Left
        ' 160.
        If trg1 = 1 Then    ' recherche si le triangle de calcul se trouve à droite

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d  ' attrape le nom des triangles un par un, de droite cette fois si
                    For Each ctrl2 In Panel1.Controls      ' étude de chaque controle de la feuille
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then   ' triangle déja recollé
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle8_6.Left + 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then   ' recollage sur le triangle de référence
                                    If couleur = 1 Or couleur = 4 Then ' test de la couleur pour vérifier chiffre
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the window, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        ' Re-enabled because the piece was disabled when it
                                        ' snapped; otherwise it would sit at home still counted as
                                        ' glued by the searches.
                                        triangle8_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next

                Next
            Next
        End If

        ' The candidate must sit exactly 53 px higher (Top - 53) at the same Left; its b side is
        ' read and must be colour 3 or 4.
        If trg1 = 1 Then    ' recherche si le triangle de calcul se trouve en bas

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g  ' attrape le nom des triangles un par un, de droite cette fois si

                    For Each ctrl3 In Panel1.Controls   ' étude de chaque controle de la feuille
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then   ' triangle déja recollé
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle8_6.Top - 53 = ctrl3.Top And triangle8_6.Left = ctrl3.Left Then   ' recollage sur le triangle de référence
                                    If couleur = 3 Or couleur = 4 Then ' test de la couleur pour vérifier chiffre
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by case 2's upper-neighbour
                                        ' search; in both cases it fills the third row, paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        triangle8_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next

                Next
            Next
        End If

        ' Suffixes 2, 4 and 6 are checked for a glued piece at exactly the same Top and Left.
        ' triangle8_6 has an even suffix and is itself disabled after snapping, hence the name
        ' exclusion. This runs even when trg1 = 0, so an unsnapped piece lying exactly on a glued
        ' even piece is rejected before cases 2 and 3 are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i  ' attrape le nom des triangles un par un
                For Each ctrl4 In Panel1.Controls      ' étude de chaque controle de la feuille
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then   ' triangle déja recollé
                            If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then  ' recollage sur le triangle de référence
                                triangle8_6.Enabled = True
                                triangle8_6.Top = triangle8_1.Top
                                triangle8_6.Left = triangle8_1.Left
                                triangle8_6.Enabled = True
                                ' Leaving here skips the window and the counter even though trg1
                                ' and the neighbour flags may already be 1; they are reset on the
                                ' next release.
                                Exit Sub
                            End If

                        End If

                    End If

                Next

            Next
        Next

        ' Reached only after all neighbour searches and the overlap check passed without an Exit
        ' Sub.
        If trg1 = 1 Then    ' si aucun recollage sur les côtés, ouverture de la feuille de calcul 1

            cal1 = New calculseul
            cal1.Show()
            ' Timer2 is started and valide is set to 1 each time a window opens, identically in
            ' all three cases.
            Timer2.Enabled = True ' lancement du test de validation
            valide.Text = "1"


            If operation = 1 Then   ' test de l'opération demdandée

                ' Addition keeps a fixed order: the anchor's d value first, this piece's g value
                ' second.
                cal1.chiffre1.Text = chiffre2d
                cal1.chiffre2.Text = chiffre1g
                cal1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the value that wins the > test first, e.g. chiffre2d 5 gives 5
                ' - 1 and chiffre2d 0 gives 1 - 0; equal values take the Else branch.
                If chiffre2d > chiffre1g Then
                    cal1.chiffre1.Text = chiffre2d
                    cal1.chiffre2.Text = chiffre1g
                Else
                    cal1.chiffre1.Text = chiffre1g
                    cal1.chiffre2.Text = chiffre2d
                End If
                cal1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds,
                ' choosing the operand order of the product at random; Randomize reseeds before
                ' each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    cal1.chiffre1.Text = chiffre2d
                    cal1.chiffre2.Text = chiffre1g
                Else
                    cal1.chiffre1.Text = chiffre1g
                    cal1.chiffre2.Text = chiffre2d
                End If

                cal1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its operands with the same > test as subtraction.
                If chiffre2d > chiffre1g Then
                    cal1.chiffre1.Text = chiffre2d
                    cal1.chiffre2.Text = chiffre1g
                Else
                    cal1.chiffre1.Text = chiffre1g
                    cal1.chiffre2.Text = chiffre2d
                End If

                cal1.signe1.Text = ":"

            End If

            ' Second row: the right-hand neighbour's g value with this piece's d value (7), using
            ' the same ordering rules per operation as the first row.
            If trd1 = 1 Then

                If operation = 1 Then

                    cal1.chiffre3.Text = chiffre3g
                    cal1.chiffre4.Text = chiffre1d
                    cal1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        cal1.chiffre3.Text = chiffre3g
                        cal1.chiffre4.Text = chiffre1d
                    Else
                        cal1.chiffre3.Text = chiffre1d
                        cal1.chiffre4.Text = chiffre3g
                    End If
                    cal1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        cal1.chiffre3.Text = chiffre3g
                        cal1.chiffre4.Text = chiffre1d
                    Else
                        cal1.chiffre3.Text = chiffre1d
                        cal1.chiffre4.Text = chiffre3g
                    End If

                    cal1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        cal1.chiffre3.Text = chiffre3g
                        cal1.chiffre4.Text = chiffre1d
                    Else
                        cal1.chiffre3.Text = chiffre1d
                        cal1.chiffre4.Text = chiffre3g
                    End If

                    cal1.signe2.Text = ":"

                End If
            End If

            ' Third row: the b value of the piece 53 px higher with this piece's h value (2).
            If trh1 = 1 Then

                If operation = 1 Then

                    cal1.chiffre5.Text = chiffre4b
                    cal1.chiffre6.Text = chiffre1h
                    cal1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        cal1.chiffre5.Text = chiffre4b
                        cal1.chiffre6.Text = chiffre1h
                    Else
                        cal1.chiffre5.Text = chiffre1h
                        cal1.chiffre6.Text = chiffre4b
                    End If
                    cal1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        cal1.chiffre5.Text = chiffre4b
                        cal1.chiffre6.Text = chiffre1h
                    Else
                        cal1.chiffre5.Text = chiffre1h
                        cal1.chiffre6.Text = chiffre4b
                    End If

                    cal1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        cal1.chiffre5.Text = chiffre4b
                        cal1.chiffre6.Text = chiffre1h
                    Else
                        cal1.chiffre5.Text = chiffre1h
                        cal1.chiffre6.Text = chiffre4b
                    End If

                    cal1.signe3.Text = ":"

                End If
            End If

            ' A row without a neighbour shows / and its result box is disabled, so no answer can
            ' be typed there.
            If trd1 = 0 Then    ' si il n'y a pas de triangle de calcul à droite
                cal1.chiffre3.Text = "/"
                cal1.chiffre4.Text = "/"
                cal1.resultat2.Text = "/"
                cal1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then    ' si il n'y a pas de triangle de calcul en bas
                cal1.chiffre5.Text = "/"
                cal1.chiffre6.Text = "/"
                cal1.resultat3.Text = "/"
                cal1.resultat3.Enabled = False
            End If

            ' With neither neighbour only the first row remains, so the total box is disabled as
            ' well.
            If trd1 = 0 And trh1 = 0 Then
                cal1.total.Text = "/"
                cal1.total.Enabled = False
            End If

            ' The nombrechiffre prefix goes on m1 and m2 always, since the first row is always
            ' filled here, and on the other label pairs only for rows that hold values.
            If chiffremultiple = 1 Then ' chiffremultiple vaut 1. Ici le chiffre de calcul se rapport à une multiplication
                cal1.m1.Text = nombrechiffre & " x"
                cal1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal1.m3.Text = nombrechiffre & " x"
                    cal1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal1.m5.Text = nombrechiffre & " x"
                    cal1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '-------------------------------------------------------



        If trg1 = 0 Then    ' si on ne trouve pas de triangle de calcul à droite

            ' Anchor case 2, tried only when case 1 glued nothing: the piece was dropped about 30
            ' px to the left of a glued piece, whose g side must be colour 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b  ' attrape le nom des triangles un par un
                    For Each ctrl In Panel1.Controls      ' étude de chaque controle de la feuille
                        If ctrl.Name = triangle Then

                            ' Same height limit against socle1 as in case 1.
                            If ctrl.Enabled = False And triangle8_6.Top < socle1.Top - triangle1_1.Height Then   ' triangle déja recollé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: candidate at Left 100, Top 200 and a drop at Left 75,
                                ' Top 204 gives 75 - 70 = 5 and 4, so the piece snaps to Left 70,
                                ' Top 200.
                                If (triangle8_6.Top - ctrl.Top <= 10 And triangle8_6.Top - ctrl.Top >= -10) And (triangle8_6.Left - (ctrl.Left - 30) <= 10 And triangle8_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then ' test de la couleur pour vérifier chiffre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_6.Top = ctrl.Top  ' recollage sur le triangle de référence
                                        triangle8_6.Left = ctrl.Left - 30
                                        triangle8_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case, and this handler never
                                        ' sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The exact test Left - 30 looks for a glued piece on the left of the snapped
            ' position; its d side is read and must be colour 2 or 4.
            If trg2 = 1 Then    ' recherche si le triangle de calcul se trouve à droite

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d  ' attrape le nom des triangles un par un
                        For Each ctrl2 In Panel1.Controls      ' étude de chaque controle de la feuille
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then   ' triangle déja recollé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle8_6.Left - 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then ' recollage sur le triangle de référence
                                        If couleur = 2 Or couleur = 4 Then ' test de la couleur pour vérifier chiffre
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is also written by case 3's left-neighbour
                                            ' search; both fill the second row, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' Same upper-neighbour test as in case 1: exactly Top - 53 at the same Left, b side,
            ' colour 3 or 4.
            If trg2 = 1 Then ' recherche si le triangle de calcul se trouve en bas

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g  ' attrape le nom des triangles un par un, de droite cette fois si
                        For Each ctrl3 In Panel1.Controls ' étude de chaque controle de la feuille
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then   ' triangle déja recollé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle8_6.Top - 53 = ctrl3.Top And triangle8_6.Left = ctrl3.Left Then   ' recollage sur le triangle de référence
                                        If couleur = 3 Or couleur = 4 Then ' test de la couleur pour vérifier chiffre
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same exact-overlap rejection as in case 1; it also runs when trg2 = 0, so it can end
            ' the release before case 3 is tried.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i  ' attrape le nom des triangles un par un

                    For Each ctrl4 In Panel1.Controls     ' étude de chaque controle de la feuille
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then   ' triangle déja recollé
                                If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then  ' recollage sur le triangle de référence
                                    triangle8_6.Enabled = True
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    triangle8_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then    ' si aucun recollage sur les côtés, ouverture de la feuille de calcul 1
                cal2 = New calculseul
                cal2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    ' First row for case 2: the anchor lies to the right, so its g value pairs
                    ' with this piece's d value (7).
                    cal2.chiffre1.Text = chiffre2g
                    cal2.chiffre2.Text = chiffre1d
                    cal2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If

                    cal2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If

                    cal2.signe1.Text = ":"
                End If

                ' Second row: the left neighbour's d value with this piece's g value (1).
                If trd2 = 1 Then ' de droite

                    If operation = 1 Then

                        cal2.chiffre3.Text = chiffre3d
                        cal2.chiffre4.Text = chiffre1g
                        cal2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If

                        cal2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If

                        cal2.signe2.Text = ":"
                    End If
                End If

                ' Third row: the b value of the piece 53 px higher with this piece's h value (2).
                If trh2 = 1 Then ' de dessous

                    If operation = 1 Then

                        cal2.chiffre5.Text = chiffre4b
                        cal2.chiffre6.Text = chiffre1h
                        cal2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            cal2.chiffre5.Text = chiffre4b
                            cal2.chiffre6.Text = chiffre1h
                        Else
                            cal2.chiffre5.Text = chiffre1h
                            cal2.chiffre6.Text = chiffre4b
                        End If
                        cal2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            cal2.chiffre5.Text = chiffre4b
                            cal2.chiffre6.Text = chiffre1h
                        Else
                            cal2.chiffre5.Text = chiffre1h
                            cal2.chiffre6.Text = chiffre4b
                        End If

                        cal2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            cal2.chiffre5.Text = chiffre4b
                            cal2.chiffre6.Text = chiffre1h
                        Else
                            cal2.chiffre5.Text = chiffre1h
                            cal2.chiffre6.Text = chiffre4b
                        End If

                        cal2.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are filled with / and their result box disabled, as in
                ' case 1.
                If trd2 = 0 Then
                    cal2.chiffre3.Text = "/"
                    cal2.chiffre4.Text = "/"
                    cal2.resultat2.Text = "/"
                    cal2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cal2.chiffre5.Text = "/"
                    cal2.chiffre6.Text = "/"
                    cal2.resultat3.Text = "/"
                    cal2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    cal2.total.Text = "/"
                    cal2.total.Enabled = False
                End If

                ' Label prefixes follow the same rule as in case 1: m1 and m2 always, the other
                ' pairs only for filled rows.
                If chiffremultiple = 1 Then

                    cal2.m1.Text = nombrechiffre & " x"
                    cal2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cal2.m3.Text = nombrechiffre & " x"
                        cal2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal2.m5.Text = nombrechiffre & " x"
                        cal2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Anchor case 3, tried only if neither side case glued: the piece was dropped about 53 px
        ' below a glued piece, whose b side must be colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then   ' si le triangle de calcul se trouve au-dessus des autres

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b  ' attrape le nom des triangles un par un
                    For Each ctrl In Panel1.Controls     ' étude de chaque controle de la feuille
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle8_6.Top < socle1.Top - triangle1_1.Height Then   ' triangle déja recollé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: candidate at Left 60, Top 100 and a drop at Left 55,
                                ' Top 158 gives 158 - 100 - 53 = 5 and 55 - 60 = -5, so the piece
                                ' snaps to Top 153, Left 60.
                                If (triangle8_6.Top - ctrl.Top - 53 <= 10 And triangle8_6.Top - ctrl.Top - 53 >= -10) And (triangle8_6.Left - ctrl.Left <= 10 And triangle8_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then ' test de la couleur pour vérifier chiffre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle8_6.Top = ctrl.Top + 53  ' recollage sur le triangle de référence
                                        triangle8_6.Left = ctrl.Left
                                        triangle8_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Left-neighbour test as in case 2: exactly Left - 30 at the same Top, d side, colour
            ' 2 or 4.
            If trg3 = 1 Then    ' recherche si le triangle de calcul se trouve à droite

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d  ' attrape le nom des triangles un par un
                        For Each ctrl2 In Panel1.Controls      ' étude de chaque controle de la feuille
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then   ' triangle déja recollé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle8_6.Left - 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then ' recollage sur le triangle de référence
                                        If couleur = 2 Or couleur = 4 Then ' test de la couleur pour vérifier chiffre
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' In this case trh3 records a right-hand neighbour: exactly Left + 30 at the same Top,
            ' g side, colour 1 or 4. No upper neighbour is searched here.
            If trg3 = 1 Then    ' recherche si le triangle de calcul se trouve en bas

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g  ' attrape le nom des triangles un par un
                        For Each ctrl3 In Panel1.Controls   ' étude de chaque controle de la feuille
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then   ' triangle déja recollé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle8_6.Left + 30 = ctrl3.Left And triangle8_6.Top = ctrl3.Top Then   ' recollage sur le triangle de référence
                                        If couleur = 1 Or couleur = 4 Then ' test de la couleur pour vérifier chiffre
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same exact-overlap rejection as in the other cases.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i  ' attrape le nom des triangles un par un
                    For Each ctrl4 In Panel1.Controls  '  étude de chaque controle de la feuille
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then   ' triangle déja recollé
                                If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then  ' recollage sur le triangle de référence
                                    triangle8_6.Enabled = True
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    triangle8_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then    ' si aucun recollage sur les côtés, ouverture de la feuille de calcul 1
                cal3 = New calculseul
                cal3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    ' First row for case 3: the anchor's b value with this piece's h value (2).
                    cal3.chiffre1.Text = chiffre2b
                    cal3.chiffre2.Text = chiffre1h
                    cal3.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        cal3.chiffre1.Text = chiffre2b
                        cal3.chiffre2.Text = chiffre1h
                    Else
                        cal3.chiffre1.Text = chiffre1h
                        cal3.chiffre2.Text = chiffre2b
                    End If
                    cal3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        cal3.chiffre1.Text = chiffre2b
                        cal3.chiffre2.Text = chiffre1h
                    Else
                        cal3.chiffre1.Text = chiffre1h
                        cal3.chiffre2.Text = chiffre2b
                    End If

                    cal3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        cal3.chiffre1.Text = chiffre2b
                        cal3.chiffre2.Text = chiffre1h
                    Else
                        cal3.chiffre1.Text = chiffre1h
                        cal3.chiffre2.Text = chiffre2b
                    End If

                    cal3.signe1.Text = ":"

                End If

                ' Second row: the left neighbour's d value with this piece's g value (1).
                If trd3 = 1 Then

                    If operation = 1 Then

                        cal3.chiffre3.Text = chiffre3d
                        cal3.chiffre4.Text = chiffre1g
                        cal3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If

                        cal3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If

                        cal3.signe2.Text = ":"

                    End If
                End If

                ' Third row here holds the right neighbour's g value with this piece's d value
                ' (7).
                If trh3 = 1 Then

                    If operation = 1 Then

                        cal3.chiffre5.Text = chiffre4g
                        cal3.chiffre6.Text = chiffre1d
                        cal3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            cal3.chiffre5.Text = chiffre4g
                            cal3.chiffre6.Text = chiffre1d
                        Else
                            cal3.chiffre5.Text = chiffre1d
                            cal3.chiffre6.Text = chiffre4g
                        End If
                        cal3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            cal3.chiffre5.Text = chiffre4g
                            cal3.chiffre6.Text = chiffre1d
                        Else
                            cal3.chiffre5.Text = chiffre1d
                            cal3.chiffre6.Text = chiffre4g
                        End If

                        cal3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            cal3.chiffre5.Text = chiffre4g
                            cal3.chiffre6.Text = chiffre1d
                        Else
                            cal3.chiffre5.Text = chiffre1d
                            cal3.chiffre6.Text = chiffre4g
                        End If

                        cal3.signe3.Text = ":"

                    End If
                End If
                ' Rows without a neighbour are filled with / and their result box disabled.
                If trd3 = 0 Then
                    cal3.chiffre3.Text = "/"
                    cal3.chiffre4.Text = "/"
                    cal3.resultat2.Text = "/"
                    cal3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    cal3.chiffre5.Text = "/"
                    cal3.chiffre6.Text = "/"
                    cal3.resultat3.Text = "/"
                    cal3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    cal3.total.Text = "/"
                    cal3.total.Enabled = False
                End If

                ' Prefixes go on m1 and m2 always and on the other pairs only when their row is
                ' filled.
                If chiffremultiple = 1 Then
                    cal3.m1.Text = nombrechiffre & " x"
                    cal3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        cal3.m3.Text = nombrechiffre & " x"
                        cal3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal3.m5.Text = nombrechiffre & " x"
                        cal3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Nothing was glued: either the drop was too low for the socle1 limit or no glued piece
        ' was in range, so the piece returns home.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then  ' si aucun recollage et donc aucun triangle de calcul
            triangle8_6.Top = triangle8_1.Top
            triangle8_6.Left = triangle8_1.Left
        End If
        ' The counter rises once per successful glue, whether or not extra neighbours were found;
        ' every rejection leaves earlier and never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then    ' si recollage, augmentation du compteur
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
