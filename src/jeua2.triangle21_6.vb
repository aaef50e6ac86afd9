' Handles the release of the mouse over the triangle21_6 tile. It tries to attach the tile beside
' or below a tile already placed in Panel1, tests its other two sides against placed tiles, and
' opens a calculseul form that pairs this tile's three fixed numbers with the numbers read from
' the sides that touch. Three attempts run in order, and each runs only when the earlier ones
' attached nothing. Each attempt snaps within 10 pixels, tests the remaining sides at exact
' offsets, rejects a spot already taken, then fills the form. A colour mismatch or an occupied
' spot sends the tile back to triangle21_1's position and ends the handler, while a successful
' placement disables the tile and raises compteurtriangle.
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' This runs on every button release over the tile. A release with neither the right nor the
    ''' left button skips the _mouseDown reset but still runs all of the placement logic below.
    ''' </summary>
    Private Sub triangle21_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_6.MouseUpEvent

        ' The right button swaps this tile for triangle21_1, shown in front. The rest of the handler
        ' does not run afterwards.
        If e.button = VB6.MouseButtonConstants.RightButton Then
            triangle21_6.Visible = False
            triangle21_1.Visible = True
            triangle21_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. With any other non-right button the flag keeps
        ' whatever value it had before this release.
        If e.button = VB6.MouseButtonConstants.LeftButton Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this method, so they keep their values between
        ' releases. They must be cleared here, or a previous drop would decide which attempts run.
        ' Per attempt, trg marks the first attached side, trd the second matching side and trh the
        ' third.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the tile's own three numbers, one per suffix g, d and h. The first attempt
        ' pairs them with chiffre2d, chiffre3g and chiffre4b, so a first-row neighbour is always
        ' shown beside 5.
        chiffre1g = 5 : chiffre1d = 2 : chiffre1h = 7

        ' First attempt: look for a placed tile whose Left is about 30 less than this tile's Left,
        ' at about the same Top. Only the odd suffixes _1, _3 and _5 across 61 groups are
        ' searched. Panel1 is scanned once per built name, which makes 183 passes over its
        ' controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                ' Controls are matched by Name against Panel1's direct children only, so a tile
                ' held by another container is never found by any of these scans.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the test this handler uses to recognise a placed
                        ' tile, because a snapped tile gets disabled. The socle1 test uses
                        ' triangle1_1's height as the tile height: at or below socle1.Top minus
                        ' that height, this first step never attaches.
                        If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", and the
                            ' length of 12 simply takes the rest of the name. For "triangle12_3",
                            ' couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" ' ON REGARDE LES TRIANGLES A DROITE DU OBTUS BASE COULEUR1 
                            ' couleur_triangle runs for every placed candidate before the position
                            ' test. The couleur value it leaves behind is read only when the
                            ' position matches, so couleur1 must be set before this call.
                            Call couleur_triangle()
                            ' Both differences must lie within -10 to 10. Example: this tile at
                            ' Left 245, Top 100 and a candidate at Left 210, Top 95 give 245 - 240
                            ' = 5 and 100 - 95 = 5, so the tile snaps to Left 240, Top 95.
                            If triangle21_6.Top - ctrl.Top <= 10 And triangle21_6.Top - ctrl.Top >= -10 And triangle21_6.Left - (ctrl.Left + 30) <= 10 And triangle21_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Values 2 and 4 accept the contact on the d side, and anything
                                ' else rejects the drop. The scan does not stop after a match, so
                                ' later candidates are tested against the snapped position and can
                                ' still move the tile again or reject it.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage works from the name in chiffre, and chiffred is
                                    ' read right after it. Setting chiffre, calling chiffrage and
                                    ' copying chiffred must stay in this order.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle21_6.Top = ctrl.Top
                                    triangle21_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. That is the state the
                                    ' occupancy scan later excludes by name, since this tile would
                                    ' otherwise match its own position.
                                    triangle21_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected: the tile returns to triangle21_1's position and
                                    ' the handler ends. No form opens and compteurtriangle is not
                                    ' changed.
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side of the first attempt. This is an exact test with no tolerance: a placed tile
        ' whose Left is exactly 30 more at the same Top. Exactness works because the tile was just
        ' placed at a fixed offset from a placed tile.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"    ' ON REGARDE DEUXIEME RANGEE VERS LA GAUCHE : COULG   
                                Call couleur_triangle()
                                ' Example: after a snap to Left 240, Top 95, only a placed tile at
                                ' Left 270, Top 95 passes this test.
                                If triangle21_6.Left + 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                    ' Values 1 and 4 accept the contact on the g side. A mismatch
                                    ' undoes the whole placement, restoring the position and
                                    ' re-enabling the tile, because the snap above had disabled
                                    ' it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This g number is shown in the form's second row, beside
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        triangle21_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed tile whose Top is exactly 53 less at the same Left. Its b number
        ' goes to chiffre4b, and only colour values 3 and 4 accept it.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"  ' ON REGARDE DEUXIEME RANGEE VERS LE BAS : COULB
                                Call couleur_triangle()
                                ' Example: with the tile at Top 95, Left 240, only a placed tile
                                ' at Top 42, Left 240 matches.
                                If triangle21_6.Top - 53 = ctrl3.Top And triangle21_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        triangle21_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This occupancy check runs whatever the first attempt found. If another disabled tile
        ' with an even suffix (_2, _4 or _6) sits at exactly this tile's position, the drop is
        ' undone before any form opens, even though trd1 or trh1 may already have been set.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Excluding the name triangle21_6 keeps the tile from matching itself
                            ' once the snap above has disabled it.
                            If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                triangle21_6.Enabled = True
                                triangle21_6.Top = triangle21_1.Top
                                triangle21_6.Left = triangle21_1.Left
                                triangle21_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second and third attempts run only when earlier flags stay 0, so at most one
        ' calculseul form opens per release. The form is shown first and then filled.
        If trg1 = 1 Then
            Dim calcul_addition As New calculseul
            calcul_addition.Show()
            ' operation picks the sign of each row. A value outside 1 to 4 leaves that row's
            ' numbers and sign as the form created them.
            If operation = 1 Then
                calcul_addition.chiffre1.Text = chiffre2d
                calcul_addition.chiffre2.Text = chiffre1g
                calcul_addition.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the row never asks for a
                ' negative result. With chiffre2d at 3 and chiffre1g at 5 the row reads 5 - 3, and
                ' on a tie the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul_addition.chiffre1.Text = chiffre2d
                    calcul_addition.chiffre2.Text = chiffre1g
                Else
                    calcul_addition.chiffre1.Text = chiffre1g
                    calcul_addition.chiffre2.Text = chiffre2d
                End If
                calcul_addition.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds from the system timer. Since Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) yields only 1 or 2, so the order of the two factors is a coin
                ' toss.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul_addition.chiffre1.Text = chiffre2d
                    calcul_addition.chiffre2.Text = chiffre1g
                Else
                    calcul_addition.chiffre1.Text = chiffre1g
                    calcul_addition.chiffre2.Text = chiffre2d
                End If
                calcul_addition.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division keeps the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul_addition.chiffre1.Text = chiffre2d
                    calcul_addition.chiffre2.Text = chiffre1g
                Else
                    calcul_addition.chiffre1.Text = chiffre1g
                    calcul_addition.chiffre2.Text = chiffre2d
                End If
                calcul_addition.signe1.Text = ":"
            End If
            ' The second row pairs the second-side number chiffre3g with this tile's chiffre1d,
            ' using the same ordering rules per operation as the first row.
            If trd1 = 1 Then 'calculer la puissance droite
                If operation = 1 Then
                    calcul_addition.chiffre3.Text = chiffre3g
                    calcul_addition.chiffre4.Text = chiffre1d
                    calcul_addition.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_addition.chiffre3.Text = chiffre3g
                        calcul_addition.chiffre4.Text = chiffre1d
                    Else
                        calcul_addition.chiffre3.Text = chiffre1d
                        calcul_addition.chiffre4.Text = chiffre3g
                    End If
                    calcul_addition.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_addition.chiffre3.Text = chiffre3g
                        calcul_addition.chiffre4.Text = chiffre1d
                    Else
                        calcul_addition.chiffre3.Text = chiffre1d
                        calcul_addition.chiffre4.Text = chiffre3g
                    End If
                    calcul_addition.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_addition.chiffre3.Text = chiffre3g
                        calcul_addition.chiffre4.Text = chiffre1d
                    Else
                        calcul_addition.chiffre3.Text = chiffre1d
                        calcul_addition.chiffre4.Text = chiffre3g
                    End If
                    calcul_addition.signe2.Text = ":"
                End If
            End If

            ' The third row pairs chiffre4b with chiffre1h, with the same ordering rules.
            If trh1 = 1 Then 'calculer la puissance haute
                If operation = 1 Then
                    calcul_addition.chiffre5.Text = chiffre4b
                    calcul_addition.chiffre6.Text = chiffre1h
                    calcul_addition.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_addition.chiffre5.Text = chiffre4b
                        calcul_addition.chiffre6.Text = chiffre1h
                    Else
                        calcul_addition.chiffre5.Text = chiffre1h
                        calcul_addition.chiffre6.Text = chiffre4b
                    End If
                    calcul_addition.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_addition.chiffre5.Text = chiffre4b
                        calcul_addition.chiffre6.Text = chiffre1h
                    Else
                        calcul_addition.chiffre5.Text = chiffre1h
                        calcul_addition.chiffre6.Text = chiffre4b
                    End If
                    calcul_addition.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_addition.chiffre5.Text = chiffre4b
                        calcul_addition.chiffre6.Text = chiffre1h
                    Else
                        calcul_addition.chiffre5.Text = chiffre1h
                        calcul_addition.chiffre6.Text = chiffre4b
                    End If
                    calcul_addition.signe3.Text = ":"
                End If
            End If
            ' A missing side shows "/" in its numbers and result box, and that box is disabled so
            ' it cannot be answered. When both extra rows are missing, the total box is disabled
            ' too, leaving only the first row.
            If trd1 = 0 Then
                calcul_addition.chiffre3.Text = "/"
                calcul_addition.chiffre4.Text = "/"
                calcul_addition.resultat2.Text = "/"
                calcul_addition.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_addition.chiffre5.Text = "/"
                calcul_addition.chiffre6.Text = "/"
                calcul_addition.resultat3.Text = "/"
                calcul_addition.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul_addition.total.Text = "/"
                calcul_addition.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled number gets a nombrechiffre & " x" label.
            ' Labels m3 to m6 are set only for rows that exist, so absent rows keep only their
            ' "/".
            If chiffremultiple = 1 Then
                calcul_addition.m1.Text = nombrechiffre & " " & "x"
                calcul_addition.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul_addition.m3.Text = nombrechiffre & " " & "x"
                    calcul_addition.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul_addition.m5.Text = nombrechiffre & " " & "x"
                    calcul_addition.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If

        ' Second attempt, mirroring the first: it looks for a placed tile whose Left is about 30
        ' more than this tile's Left and reads that tile's g number.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" ' ON REGARDE LES TRIANGLES A GAUCHE DU OBTUS BASE COULEUR1 
                                Call couleur_triangle()
                                ' Example: this tile at Left 185 and a candidate at Left 210 give
                                ' 185 - 180 = 5, so the tile snaps to Left 180 at the candidate's
                                ' Top.
                                If triangle21_6.Top - ctrl.Top <= 10 And triangle21_6.Top - ctrl.Top >= -10 And triangle21_6.Left - (ctrl.Left - 30) <= 10 And triangle21_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Values 1 and 4 accept the g side. As in the first attempt, a
                                    ' later candidate in the same scan can still move or reject
                                    ' the tile.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_6.Top = ctrl.Top
                                        triangle21_6.Left = ctrl.Left - 30
                                        triangle21_6.Enabled = False
                                        trg2 = 1
                                        ' Only this attempt sets gauche. The other attempts and
                                        ' the early exits leave it as it was.
                                        gauche = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second side: a placed tile whose Left is exactly 30 less at the same Top. Values 2
            ' and 4 accept it, and its d number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"    ' ON REGARDE DEUXIEME RANGEE VERS LA DROITE : COULD 
                                    Call couleur_triangle()
                                    If triangle21_6.Left - 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Third side: the same 53-pixel check as in the first attempt, filling chiffre4b. Both
            ' attempts share chiffre4b, but only one of them can run on a release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"  ' ON REGARDE DEUXIEME RANGEE VERS LE BAS : COULB
                                    Call couleur_triangle()
                                    If triangle21_6.Top - 53 = ctrl3.Top And triangle21_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check runs again because this attempt may have moved the tile to a new
            ' spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                    triangle21_6.Enabled = True
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    triangle21_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g and chiffre4b
            ' with chiffre1h. The ordering rules per operation are the same as in the first
            ' attempt.
            If trg2 = 1 Then
                Dim calcul_addition2 As New calculseul
                calcul_addition2.Show()
                If operation = 1 Then
                    calcul_addition2.chiffre1.Text = chiffre2g
                    calcul_addition2.chiffre2.Text = chiffre1d
                    calcul_addition2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first rule applies here too: with chiffre2g at 9 and chiffre1d at
                    ' 2, the row reads 9 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul_addition2.chiffre1.Text = chiffre2g
                        calcul_addition2.chiffre2.Text = chiffre1d
                    Else
                        calcul_addition2.chiffre1.Text = chiffre1d
                        calcul_addition2.chiffre2.Text = chiffre2g
                    End If
                    calcul_addition2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_addition2.chiffre1.Text = chiffre2g
                        calcul_addition2.chiffre2.Text = chiffre1d
                    Else
                        calcul_addition2.chiffre1.Text = chiffre1d
                        calcul_addition2.chiffre2.Text = chiffre2g
                    End If
                    calcul_addition2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_addition2.chiffre1.Text = chiffre2g
                        calcul_addition2.chiffre2.Text = chiffre1d
                    Else
                        calcul_addition2.chiffre1.Text = chiffre1d
                        calcul_addition2.chiffre2.Text = chiffre2g
                    End If
                    calcul_addition2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_addition2.chiffre3.Text = chiffre3d
                        calcul_addition2.chiffre4.Text = chiffre1g
                        calcul_addition2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_addition2.chiffre3.Text = chiffre3d
                            calcul_addition2.chiffre4.Text = chiffre1g
                        Else
                            calcul_addition2.chiffre3.Text = chiffre1g
                            calcul_addition2.chiffre4.Text = chiffre3d
                        End If
                        calcul_addition2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_addition2.chiffre3.Text = chiffre3d
                            calcul_addition2.chiffre4.Text = chiffre1g
                        Else
                            calcul_addition2.chiffre3.Text = chiffre1g
                            calcul_addition2.chiffre4.Text = chiffre3d
                        End If
                        calcul_addition2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_addition2.chiffre3.Text = chiffre3d
                            calcul_addition2.chiffre4.Text = chiffre1g
                        Else
                            calcul_addition2.chiffre3.Text = chiffre1g
                            calcul_addition2.chiffre4.Text = chiffre3d
                        End If
                        calcul_addition2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_addition2.chiffre5.Text = chiffre4b
                        calcul_addition2.chiffre6.Text = chiffre1h
                        calcul_addition2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_addition2.chiffre5.Text = chiffre4b
                            calcul_addition2.chiffre6.Text = chiffre1h
                        Else
                            calcul_addition2.chiffre5.Text = chiffre1h
                            calcul_addition2.chiffre6.Text = chiffre4b
                        End If
                        calcul_addition2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_addition2.chiffre5.Text = chiffre4b
                            calcul_addition2.chiffre6.Text = chiffre1h
                        Else
                            calcul_addition2.chiffre5.Text = chiffre1h
                            calcul_addition2.chiffre6.Text = chiffre4b
                        End If
                        calcul_addition2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_addition2.chiffre5.Text = chiffre4b
                            calcul_addition2.chiffre6.Text = chiffre1h
                        Else
                            calcul_addition2.chiffre5.Text = chiffre1h
                            calcul_addition2.chiffre6.Text = chiffre4b
                        End If
                        calcul_addition2.signe3.Text = ":"
                    End If
                End If
                ' The second row and its result box are blanked out when no second side matched.
                ' Below, the total is disabled when both extra rows are blank.
                If trd2 = 0 Then
                    calcul_addition2.chiffre3.Text = "/"
                    calcul_addition2.chiffre4.Text = "/"
                    calcul_addition2.resultat2.Text = "/"
                    calcul_addition2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_addition2.chiffre5.Text = "/"
                    calcul_addition2.chiffre6.Text = "/"
                    calcul_addition2.resultat3.Text = "/"
                    calcul_addition2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_addition2.total.Text = "/"
                    calcul_addition2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul_addition2.m1.Text = nombrechiffre & " " & "x"
                    calcul_addition2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul_addition2.m3.Text = nombrechiffre & " " & "x"
                        calcul_addition2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul_addition2.m5.Text = nombrechiffre & " " & "x"
                        calcul_addition2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If

        ' Third attempt, tried only when neither horizontal attempt attached: it looks for a
        ' placed tile whose Top is about 53 less at about the same Left. Example: a candidate at
        ' Top 100, Left 210 and the tile at Top 158, Left 205 give 158 - 100 - 53 = 5 and -5 + ...
        ' = 5, so the tile moves to Top 153, Left 210.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" ' ON REGARDE LES TRIANGLES BAS DU OBTUS BASE COULEUR1 
                                Call couleur_triangle()
                                If triangle21_6.Top - ctrl.Top - 53 <= 10 And triangle21_6.Top - ctrl.Top - 53 >= -10 And triangle21_6.Left - ctrl.Left <= 10 And triangle21_6.Left - ctrl.Left >= -10 Then
                                    ' Values 3 and 4 accept the contact on the b side, and
                                    ' anything else rejects the drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle21_6.Top = ctrl.Top + 53
                                        triangle21_6.Left = ctrl.Left
                                        triangle21_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second side: a placed tile whose Left is exactly 30 less at the same Top. Its d
            ' number goes to chiffre3d, recorded by trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"    ' ON REGARDE DEUXIEME RANGEE VERS LA DROITE : COULD 
                                    Call couleur_triangle()
                                    If triangle21_6.Left - 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Here the third side is a horizontal neighbour whose Left is exactly 30 more. Its g
            ' number is still kept in chiffre4g, flagged by trh3 and shown in the third row beside
            ' chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"  ' ON REGARDE DEUXIEME RANGEE VERS LA GAUCHE : COULG
                                    Call couleur_triangle()
                                    If triangle21_6.Left + 30 = ctrl3.Left And triangle21_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This occupancy check tests the position reached by the vertical snap before the form
            ' opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                    triangle21_6.Enabled = True
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    triangle21_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim calcul_addition3 As New calculseul
                calcul_addition3.Show()
                If operation = 1 Then
                    calcul_addition3.chiffre1.Text = chiffre2b
                    calcul_addition3.chiffre2.Text = chiffre1h
                    calcul_addition3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul_addition3.chiffre1.Text = chiffre2b
                        calcul_addition3.chiffre2.Text = chiffre1h
                    Else
                        calcul_addition3.chiffre1.Text = chiffre1h
                        calcul_addition3.chiffre2.Text = chiffre2b
                    End If
                    calcul_addition3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_addition3.chiffre1.Text = chiffre2b
                        calcul_addition3.chiffre2.Text = chiffre1h
                    Else
                        calcul_addition3.chiffre1.Text = chiffre1h
                        calcul_addition3.chiffre2.Text = chiffre2b
                    End If
                    calcul_addition3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_addition3.chiffre1.Text = chiffre2b
                        calcul_addition3.chiffre2.Text = chiffre1h
                    Else
                        calcul_addition3.chiffre1.Text = chiffre1h
                        calcul_addition3.chiffre2.Text = chiffre2b
                    End If
                    calcul_addition3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_addition3.chiffre3.Text = chiffre3d
                        calcul_addition3.chiffre4.Text = chiffre1g
                        calcul_addition3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_addition3.chiffre3.Text = chiffre3d
                            calcul_addition3.chiffre4.Text = chiffre1g
                        Else
                            calcul_addition3.chiffre3.Text = chiffre1g
                            calcul_addition3.chiffre4.Text = chiffre3d
                        End If
                        calcul_addition3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_addition3.chiffre3.Text = chiffre3d
                            calcul_addition3.chiffre4.Text = chiffre1g
                        Else
                            calcul_addition3.chiffre3.Text = chiffre1g
                            calcul_addition3.chiffre4.Text = chiffre3d
                        End If
                        calcul_addition3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_addition3.chiffre3.Text = chiffre3d
                            calcul_addition3.chiffre4.Text = chiffre1g
                        Else
                            calcul_addition3.chiffre3.Text = chiffre1g
                            calcul_addition3.chiffre4.Text = chiffre3d
                        End If
                        calcul_addition3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_addition3.chiffre5.Text = chiffre4g
                        calcul_addition3.chiffre6.Text = chiffre1d
                        calcul_addition3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_addition3.chiffre5.Text = chiffre4g
                            calcul_addition3.chiffre6.Text = chiffre1d
                        Else
                            calcul_addition3.chiffre5.Text = chiffre1d
                            calcul_addition3.chiffre6.Text = chiffre4g
                        End If
                        calcul_addition3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_addition3.chiffre5.Text = chiffre4g
                            calcul_addition3.chiffre6.Text = chiffre1d
                        Else
                            calcul_addition3.chiffre5.Text = chiffre1d
                            calcul_addition3.chiffre6.Text = chiffre4g
                        End If
                        calcul_addition3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_addition3.chiffre5.Text = chiffre4g
                            calcul_addition3.chiffre6.Text = chiffre1d
                        Else
                            calcul_addition3.chiffre5.Text = chiffre1d
                            calcul_addition3.chiffre6.Text = chiffre4g
                        End If
                        calcul_addition3.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are blanked out exactly as in the other two attempts.
                If trd3 = 0 Then
                    calcul_addition3.chiffre3.Text = "/"
                    calcul_addition3.chiffre4.Text = "/"
                    calcul_addition3.resultat2.Text = "/"
                    calcul_addition3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_addition3.chiffre5.Text = "/"
                    calcul_addition3.chiffre6.Text = "/"
                    calcul_addition3.resultat3.Text = "/"
                    calcul_addition3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_addition3.total.Text = "/"
                    calcul_addition3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_addition3.m1.Text = nombrechiffre & " " & "x"
                    calcul_addition3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul_addition3.m3.Text = nombrechiffre & " " & "x"
                        calcul_addition3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul_addition3.m5.Text = nombrechiffre & " " & "x"
                        calcul_addition3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Nothing attached: the tile returns to triangle21_1's position. No line on this path
        ' disables it, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_6.Top = triangle21_1.Top
            triangle21_6.Left = triangle21_1.Left

        End If

        ' The counter rises once per successful placement. It is reached only when no check
        ' rejected the drop, because each rejection exits earlier, and compteur shows the new
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
