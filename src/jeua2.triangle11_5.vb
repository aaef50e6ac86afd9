Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the mouse release on triangle11_5. A right click swaps in triangle11_6. Otherwise
    ''' the piece is snapped to placed neighbours whose touching colours fit, or sent back to
    ''' triangle11_2's position. A successful drop opens one calculseul exercise row per matched
    ''' side and adds one to the counter.
    ''' </summary>
    Private Sub triangle11_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_5.MouseUpEvent
        'si on clic droit sur un triangle, on fait apparaitre l'autre moitié du triangle (on retrouve le quadrilatère)
        If e.button = 2 Then
            ' A right click only swaps the visible half: triangle11_5 is hidden and triangle11_6
            ' is shown on top wherever it already sits. Exit Sub then skips all placement logic,
            ' so nothing moves, nothing is checked and the counter is unchanged.
            triangle11_5.Visible = False
            triangle11_6.Visible = True
            triangle11_6.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown, but every button other than 2, including
        ' 1, goes on into the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tr flags are form fields that keep their values between drops, so they are zeroed on
        ' every release. Later branches choose which placement pass runs by testing trg1 and trg2
        ' for 0, and the counter at the end tests all three trg flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on the three sides of this piece: 8 on the g side, 5 on the d side
        ' and 1 on the b side. Each exercise row pairs one of these with the number read from the
        ' touching side of a neighbour.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 1
        'on va chercher le triangle de gauche
        For a = 1 To 61
            ' Only the even suffixes 2, 4 and 6 are tried for each of the 61 first indices. The
            ' anchor search therefore checks 183 possible names, and compares each one against
            ' every control on Panel1.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The loop does not stop after a match. Later controls are tested against the
                ' position already snapped, and a later nearby anchor with a wrong colour still
                ' sends the piece back.
                For Each ctrl In Panel1.Controls
                    ' A candidate anchor must already be placed (disabled). Its Top must also be
                    ' less than socle1's Top minus one piece height (triangle1_1.Height), which
                    ' excludes any control lying within that band above socle1 or lower.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                        ' Mid is 1-based and the word triangle has eight characters, so
                        ' Mid(triangle, 9, 12) returns the suffix after it. For triangle7_4 the
                        ' key becomes coul7_4d, which asks couleur_triangle for the colour of that
                        ' piece's d side.
                        couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                        Call couleur_triangle()
                        ' The piece must lie within 10 pixels, both ways, of the spot 30 pixels
                        ' right of the anchor at the anchor's Top. Example: anchor at Left 100 and
                        ' Top 200, piece at Left 138 and Top 195. Then 138 - 130 = 8 and 195 - 200
                        ' = -5, both within range, so it matches.
                        If triangle11_5.Top - ctrl.Top <= 10 And triangle11_5.Top - ctrl.Top >= -10 And triangle11_5.Left - (ctrl.Left + 30) <= 10 And triangle11_5.Left - (ctrl.Left + 30) >= -10 Then
                            ' The anchor's d side is accepted only with colour code 3 or 4;
                            ' couleur was just filled by couleur_triangle from couleur1.
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                ' chiffrage reads the key in chiffre and returns the anchor's
                                ' d-side number in chiffred, which is kept in chiffre2d for the
                                ' first exercise row.
                                Call chiffrage()
                                chiffre2d = chiffred
                                ' Snapping sets the exact offset (same Top, Left + 30) that the
                                ' neighbour searches below compare with =. Disabling the piece
                                ' marks it as placed, the same Not Enabled state this handler
                                ' looks for in other pieces.
                                triangle11_5.Top = ctrl.Top
                                triangle11_5.Left = ctrl.Left + 30
                                triangle11_5.Enabled = False
                                trg1 = 1
                            Else
                                ' A nearby anchor with an incompatible colour cancels the drop:
                                ' the piece returns to triangle11_2's position, no window opens
                                ' and nothing is counted.
                                triangle11_5.Top = triangle11_2.Top
                                triangle11_5.Left = triangle11_2.Left
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next


        'si trg1=1 on cherche le triangle de droite qui marchera avec
        If trg1 = 1 Then
            ' The right-neighbour search runs only after an anchor was found. It needs exact
            ' equality rather than a tolerance, because the piece now sits on the grid.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' Only placed (disabled) pieces count here, but unlike the anchor
                            ' search there is no height limit relative to socle1.
                            If Not ctrl2.Enabled Then
                                ' The neighbour's g side touches this piece's d side, so its g
                                ' colour and g number are read; for triangle12_2 the key would be
                                ' coul12_2g.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The neighbour must be exactly 30 pixels to the right at the same
                                ' Top; with the piece snapped to Left 130, that means a control at
                                ' Left 160.
                                If ctrl2.Left = triangle11_5.Left + 30 And triangle11_5.Top = ctrl2.Top Then
                                    ' Accepted g-side colour codes are 2 or 4. The number goes to
                                    ' chiffre3g, and trd1 turns on the second exercise row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A touching neighbour with the wrong colour undoes the
                                        ' snap: the piece goes back to triangle11_2's place and is
                                        ' enabled again so it can be dragged anew.
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        triangle11_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        'on cherche le triangle du haut  une fois trouvé on marquera trh3=1
        If trg1 = 1 Then
            ' The third side needs a placed neighbour exactly 53 pixels lower (Top grows downward)
            ' at the same Left, read through its h side.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                If ctrl3.Top = triangle11_5.Top + 53 And ctrl3.Left = triangle11_5.Left Then
                                    ' Accepted h-side codes are 1 or 4. The value lands in
                                    ' chiffre4h, a field that all three placement passes use for
                                    ' the lower neighbour.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' This is the same rollback as for the right neighbour, so
                                        ' the piece is again free to be dragged.
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        triangle11_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        'ON vérifie que l'on a pas rempli tout un triangle
        For h = 1 To 61
            ' This check walks the odd suffixes 1, 3 and 5, the other family of pieces, and
            ' rejects the drop if one of them is already placed at exactly this position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test excludes triangle11_5 itself, which belongs to the odd
                            ' family and was disabled when it snapped, so it would otherwise
                            ' always match its own position.
                            Dim triangleprecedenth As Boolean = (triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5")
                            If triangleprecedenth Then
                                ' The overlapping drop is undone: the piece is enabled again and
                                ' moved back to triangle11_2's position. Exit Sub leaves before
                                ' any window opens or the counter changes.
                                triangle11_5.Enabled = True
                                triangle11_5.Top = triangle11_2.Top
                                triangle11_5.Left = triangle11_2.Left
                                triangle11_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        'si on a trouvé le triangle de gauche (trg1=1) on ouvre calcul seul
        If trg1 = 1 Then
            ' Each successful drop opens a new calculseul window. Show is non-modal and returns at
            ' once, so the fields below are filled after the window is already visible.
            With New calculseul
                .Show()
                'on débute par le triangle de gauche
                If operation = 1 Then
                    .chiffre1.Text = chiffre2d
                    .chiffre2.Text = chiffre1g
                    .signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger number goes first: with chiffre2d = 3 and
                    ' chiffre1g = 8 the row reads 8 - 3. When both are equal the else branch puts
                    ' chiffre1g first, which shows the same thing.
                    If chiffre2d > chiffre1g Then
                        .chiffre1.Text = chiffre2d
                        .chiffre2.Text = chiffre1g
                    Else
                        .chiffre1.Text = chiffre1g
                        .chiffre2.Text = chiffre2d
                    End If
                    .signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' For multiplication the order is a coin flip. Rnd is in [0, 1), so 2 * Rnd()
                    ' + 1 is in [1, 3) and Int yields 1 or 2, which decides the factor shown
                    ' first. Randomize reseeds from the system timer before each draw.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        .chiffre1.Text = chiffre2d
                        .chiffre2.Text = chiffre1g
                    Else
                        .chiffre1.Text = chiffre1g
                        .chiffre2.Text = chiffre2d
                    End If
                    .signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division also puts the larger value first, so with 8 and 3 the row reads 8 :
                    ' 3.
                    If chiffre2d > chiffre1g Then
                        .chiffre1.Text = chiffre2d
                        .chiffre2.Text = chiffre1g
                    Else
                        .chiffre1.Text = chiffre1g
                        .chiffre2.Text = chiffre2d
                    End If
                    .signe1.Text = ":"
                End If

                'on cherche le triangle de droite 
                If trd1 = 1 Then
                    If operation = 1 Then
                        .chiffre3.Text = chiffre3g
                        .chiffre4.Text = chiffre1d
                        .signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            .chiffre3.Text = chiffre3g
                            .chiffre4.Text = chiffre1d
                        Else
                            .chiffre3.Text = chiffre1d
                            .chiffre4.Text = chiffre3g
                        End If
                        .signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            .chiffre3.Text = chiffre3g
                            .chiffre4.Text = chiffre1d
                        Else
                            .chiffre3.Text = chiffre1d
                            .chiffre4.Text = chiffre3g
                        End If
                        .signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3g > chiffre1d Then
                            .chiffre3.Text = chiffre3g
                            .chiffre4.Text = chiffre1d
                        Else
                            .chiffre3.Text = chiffre1d
                            .chiffre4.Text = chiffre3g
                        End If
                        .signe2.Text = ":"

                    End If

                End If

                'on cherche de triangle du haut
                If trh1 = 1 Then
                    If operation = 1 Then
                        .chiffre5.Text = chiffre4h
                        .chiffre6.Text = chiffre1b
                        .signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b

                        Else
                            .chiffre5.Text = chiffre1b
                            .chiffre6.Text = chiffre4h
                        End If
                        .signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                        Else
                            .chiffre5.Text = chiffre1b
                            .chiffre6.Text = chiffre4h
                        End If
                        .signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                        Else
                            .chiffre5.Text = chiffre1b
                            .chiffre6.Text = chiffre4h
                        End If
                        .signe3.Text = ":"

                    End If

                End If
                'on supprime les autres triangles s'il ne donne pas d'info
                If trd1 = 0 Then
                    .chiffre3.Text = "/"
                    .chiffre4.Text = "/"
                    .resultat2.Text = "/"
                    .resultat2.Enabled = False
                End If
                If trh1 = 0 Then
                    .chiffre5.Text = "/"
                    .chiffre6.Text = "/"
                    .resultat3.Text = "/"
                    .resultat3.Enabled = False
                End If
                ' The total box is usable only when at least one extra row exists; with just the
                ' anchor row it is blanked and disabled too.
                If trd1 = 0 And trh1 = 0 Then
                    .total.Text = "/"
                    .total.Enabled = False
                End If
                'si le nombre de chiffre est plus important que les 2 du quadrilatère
                If chiffremultiple = 1 Then
                    .m1.Text = nombrechiffre & " x"
                    .m2.Text = nombrechiffre & " x"
                    If trd1 = 1 Then
                        .m3.Text = nombrechiffre & " x"
                        .m4.Text = nombrechiffre & " x"
                    End If
                    If trh1 = 1 Then
                        .m5.Text = nombrechiffre & " x"
                        .m6.Text = nombrechiffre & " x"
                    End If
                End If
            End With
        End If
        'si on n'a pas trouvé le triangle de gauche on va vérifier si le triangle de droite existe
        If trg1 = 0 Then
            ' The second pass is reached only when no left anchor matched. It repeats the scan
            ' with the piece expected 30 pixels left of an anchor, reading the anchor's g side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                            Call couleur_triangle()
                            ' This is the same ±10 pixel window, now centred on Left - 30: an
                            ' anchor at Left 100 accepts a piece whose Left is between 60 and 80.
                            If triangle11_5.Top - ctrl.Top <= 10 And triangle11_5.Top - ctrl.Top >= -10 And triangle11_5.Left - (ctrl.Left - 30) <= 10 And triangle11_5.Left - (ctrl.Left - 30) >= -10 Then
                                ' Accepted g codes are 2 or 4. The value is kept in chiffre2g, and
                                ' the piece snaps to exactly 30 pixels left of the anchor at its
                                ' Top.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                    Call chiffrage()
                                    chiffre2g = chiffreg
                                    triangle11_5.Top = ctrl.Top
                                    triangle11_5.Left = ctrl.Left - 30
                                    triangle11_5.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only in this pass; this handler never
                                    ' resets it.
                                    gauche = 1
                                Else
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'si trg2=1 , on cherche le triangle de droite
            If trg2 = 1 Then
                ' The neighbour on the other side for this pass is a placed piece exactly 30
                ' pixels left of the snapped piece, read through its d side.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    ' The test uses exact equality, so only a neighbour already on
                                    ' the grid at Left - 30 and the same Top matches.
                                    If triangle11_5.Left - 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                        ' d-side codes 3 or 4 are accepted; they fill chiffre3d
                                        ' and turn on the second row through trd2.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'si trg2=1 on cherche le triangle du haut
            If trg2 = 1 Then
                ' The lower-neighbour search is identical to the first pass: 53 pixels down, same
                ' Left, h side with code 1 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle11_5.Top + 53 = ctrl3.Top And triangle11_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'ON vérifie que l'on a pas rempli tout un triangle
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                Dim triangleprecedenth As Boolean = (triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5")
                                If triangleprecedenth Then
                                    triangle11_5.Enabled = True
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    triangle11_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            'si on a trouvé le triangle de droite trg2= 1
            If trg2 = 1 Then
                ' In this pass's exercise window, the first row pairs the right anchor's g number
                ' (chiffre2g) with this piece's d number (5).
                With New calculseul
                    .Show()
                    'on débute par le triangle de droite

                    If operation = 1 Then
                        .chiffre1.Text = chiffre2g
                        .chiffre2.Text = chiffre1d
                        .signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction and division show the larger value first, so chiffre2g = 9
                        ' gives 9 - 5.
                        If chiffre2g > chiffre1d Then
                            .chiffre1.Text = chiffre2g
                            .chiffre2.Text = chiffre1d
                        Else
                            .chiffre1.Text = chiffre1d
                            .chiffre2.Text = chiffre2g
                        End If
                        .signe1.Text = "-"
                    ElseIf operation = 3 Then
                        ' The order of the factors in multiplication is again random, 1 or 2 from
                        ' Int(2 * Rnd() + 1).
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            .chiffre1.Text = chiffre2g
                            .chiffre2.Text = chiffre1d
                        Else
                            .chiffre1.Text = chiffre1d
                            .chiffre2.Text = chiffre2g
                        End If
                        .signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2g > chiffre1d Then
                            .chiffre1.Text = chiffre2g
                            .chiffre2.Text = chiffre1d
                        Else
                            .chiffre1.Text = chiffre1d
                            .chiffre2.Text = chiffre2g
                        End If
                        .signe1.Text = ":"
                    End If

                    'on cherche le triangle de gauche
                    If trd2 = 1 Then
                        If operation = 1 Then
                            .chiffre3.Text = chiffre3d
                            .chiffre4.Text = chiffre1g
                            .signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = "-"
                        ElseIf operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1) 'calcul aleatoire
                            If mul = 1 Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = ":"

                        End If

                    End If


                    'on cherche de triangle du haut
                    If trh2 = 1 Then
                        If operation = 1 Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                            .signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1) 'calcul aleatoire
                            If mul = 1 Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4h > chiffre1b Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = ":"

                        End If


                    End If
                    'on cache les autres triangles
                    If trd2 = 0 Then
                        .chiffre3.Text = "/"
                        .chiffre4.Text = "/"
                        .resultat2.Text = "/"
                        .resultat2.Enabled = False
                    End If
                    If trh2 = 0 Then
                        .chiffre5.Text = "/"
                        .chiffre6.Text = "/"
                        .resultat3.Text = "/"
                        .resultat3.Enabled = False
                    End If
                    If trd2 = 0 And trh2 = 0 Then
                        .total.Text = "/"
                        .total.Enabled = False
                    End If
                    'si le nombre de chiffre est plus important que les 2 du quadrilatère
                    If chiffremultiple = 1 Then
                        .m1.Text = nombrechiffre & " x"
                        .m2.Text = nombrechiffre & " x"
                        If trd2 = 1 Then
                            .m3.Text = nombrechiffre & " x"
                            .m4.Text = nombrechiffre & " x"
                        End If
                        If trh2 = 1 Then
                            .m5.Text = nombrechiffre & " x"
                            .m6.Text = nombrechiffre & " x"
                        End If
                    End If

                End With
            End If

        End If
        'si on a pas trouvé le triangle de gauche et si on a pas trouvé le triangle de droite
        If trg1 = 0 And trg2 = 0 Then
            ' The third pass runs only when neither side anchor matched. Here the anchor is a
            ' placed piece about 53 pixels lower, read through its h side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                            Call couleur_triangle()
                            ' The tolerance is centred on Top = anchor Top - 53: an anchor at Top
                            ' 300 accepts a piece whose Top is between 237 and 257 and whose Left
                            ' is within 10 of the anchor's Left.
                            If triangle11_5.Top - ctrl.Top + 53 <= 10 And triangle11_5.Top - ctrl.Top + 53 >= -10 And triangle11_5.Left - ctrl.Left <= 10 And triangle11_5.Left - ctrl.Left >= -10 Then
                                ' h codes 1 or 4 accept the anchor. Its number goes to chiffre2h,
                                ' and the piece snaps to exactly 53 pixels above it at the same
                                ' Left.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                    Call chiffrage()
                                    chiffre2h = chiffreh
                                    triangle11_5.Top = ctrl.Top - 53
                                    triangle11_5.Left = ctrl.Left
                                    triangle11_5.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            'si trg3=1 on cherche le triangle de droite
            If trg3 = 1 Then
                ' With an anchor below, both side neighbours are searched for. The first is a
                ' placed piece 30 pixels to the left, read on its d side into chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle11_5.Left - 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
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
                ' The second is a placed piece 30 pixels to the right, read on its g side into
                ' chiffre3g. Both searches set trd3, so it is 1 when either side neighbour
                ' matched.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle11_5.Left + 30 = ctrl3.Left And triangle11_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'ON vérifie que l'on a pas rempli tout un triangle
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                Dim triangleprecedenth As Boolean = (triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5")
                                If triangleprecedenth Then
                                    triangle11_5.Enabled = True
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    triangle11_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                ' The first row pairs the lower anchor's h number (chiffre2h) with this piece's b
                ' number (1), ordered by the same sign rules.
                With New calculseul
                    .Show()

                    'on commence par le triangle du haut
                    If operation = 1 Then
                        .chiffre1.Text = chiffre2h
                        .chiffre2.Text = chiffre1b
                        .signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            .chiffre1.Text = chiffre2h
                            .chiffre2.Text = chiffre1b
                        Else
                            .chiffre1.Text = chiffre1b
                            .chiffre2.Text = chiffre2h
                        End If
                        .signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            .chiffre1.Text = chiffre2h
                            .chiffre2.Text = chiffre1b
                        Else
                            .chiffre1.Text = chiffre1b
                            .chiffre2.Text = chiffre2h
                        End If
                        .signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2h > chiffre1b Then
                            .chiffre1.Text = chiffre2h
                            .chiffre2.Text = chiffre1b
                        Else
                            .chiffre1.Text = chiffre1b
                            .chiffre2.Text = chiffre2h
                        End If
                        .signe1.Text = ":"
                    End If

                    'on cherche le triangle de droite
                    If trd3 = 1 Then
                        If operation = 1 Then
                            .chiffre3.Text = chiffre3d
                            .chiffre4.Text = chiffre1g
                            .signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = ":"

                        End If
                    End If
                    'on cherche le triangle du bas
                    If trh3 = 1 Then
                        If operation = 1 Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                            .signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4h > chiffre1b Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = ":"

                        End If
                    End If

                    'on masque les triangles inutiles
                    If trd3 = 0 Then
                        .chiffre3.Text = "/"
                        .chiffre4.Text = "/"
                        .resultat2.Text = "/"
                        .resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        .chiffre5.Text = "/"
                        .chiffre6.Text = "/"
                        .resultat3.Text = "/"
                        .resultat3.Enabled = False
                    End If
                    If trd3 = 0 And trh3 = 0 Then
                        .total.Text = "/"
                        .total.Enabled = False
                    End If

                    'si le nombre de chiffre est plus important que les 2 du quadrilatère
                    If chiffremultiple = 1 Then
                        .m1.Text = nombrechiffre & " x"
                        .m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            .m3.Text = nombrechiffre & " x"
                            .m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            .m5.Text = nombrechiffre & " x"
                            .m6.Text = nombrechiffre & " x"
                        End If
                    End If

                End With
            End If

        End If
        'si un triangle a été trouvé ( trg1=1 ou trg2=1 ou trg3=1)
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises by one for each successful drop, however many rows were filled,
            ' because every rejection before this point already left with Exit Sub.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no pass found an anchor, the piece is put back at triangle11_2's position; Enabled
        ' is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_5.Top = triangle11_2.Top
            triangle11_5.Left = triangle11_2.Left
        End If


    End Sub

End Class
