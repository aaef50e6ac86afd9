' Handles the release of the draggable triangle piece triangle10_6 on the seul form. The piece is
' snapped beside or below a piece already placed on Panel1, and each touching side is checked
' against the neighbour's side through couleur_triangle, which reads couleur1 and leaves its
' answer in couleur. For accepted sides the neighbour's number is fetched through chiffrage, which
' reads chiffre and leaves its answer in chiffreg, chiffred or chiffreb. Up to three operations
' are then written into a new calculseul window, each pairing a neighbour's number with this
' piece's own side number, using the sign chosen by operation. A rejected drop sends the piece
' back to triangle10_1's position, and an accepted one raises the placed-piece counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Three placements are tried in a fixed order: to the right of a placed piece (trg1), to its
    ''' left (trg2), then below it (trg3). A later placement is tried only when the earlier ones
    ''' found no piece within the snap tolerance, because any colour rejection exits the handler at
    ''' once. Each placement follows the same sequence: the main snap, then exact-position checks
    ''' for extra neighbours, then an overlap check, then filling the calculation window. So at most
    ''' one calculseul window opens per release.
    ''' </summary>
    Private Sub triangle10_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_6.MouseUpEvent
        ' A right-button release swaps this piece for triangle10_1, which is shown on top, and
        ' returns before any snapping or scoring is done.
        If e.button = 2 Then
            triangle10_6.Visible = False
            triangle10_1.Visible = True
            triangle10_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag flag. Any other button value still runs the
        ' snapping below but leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' At most one of these three windows is created in a call, because the three placement
        ' branches exclude each other through trg1, trg2 and trg3.
        Dim calcul_seul_gauche As calculseul
        Dim calcul_seul_droite As calculseul
        Dim calcul_seul_haut As calculseul
        ' The nine flags are reset on every release so that results from an earlier drop cannot
        ' leak into this one. trg marks the main snap, trd the second-row neighbour and trh the
        ' third-row neighbour, and the suffix 1, 2 or 3 names the placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers on its g, d and h sides. Each operation pairs one of
        ' them with the matching neighbour's number, for example chiffre1g = 3 against the number
        ' fetched for the neighbour's d side.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 7
        ' The names built here use only the odd suffixes 1, 3 and 5, giving 61 × 3 = 183 candidate
        ' names, and each name scans every control on Panel1. Because the suffix 6 is never built
        ' here, this piece is never matched against itself in this pass.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a piece already placed. The height test
                        ' only accepts drops above the base. For example, with socle1.Top = 500
                        ' and triangle1_1.Height = 50, this piece's Top must be below 450.
                        If ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from the 9th character strips the 8-letter "triangle" prefix, so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' final letter names the neighbour's side being tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call as the colour code of the side
                            ' named in couleur1.
                            couleur_triangle()
                            ' The target is 30 pixels to the right of ctrl, with a ±10 pixel
                            ' tolerance on each axis. For example, ctrl at Top 100 and Left 130
                            ' gives a target of (100, 160), so a drop at (105, 165) is accepted,
                            ' while one at (100, 171) is not.
                            If triangle10_6.Top - ctrl.Top <= 10 And triangle10_6.Top - ctrl.Top >= -10 And triangle10_6.Left - (ctrl.Left + 30) <= 10 And triangle10_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's d side must carry code 2 or 4. Code 4 is
                                ' accepted by every side check in this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is passed to chiffrage the same way couleur1 is
                                    ' passed to couleur_triangle, and the number comes back in
                                    ' chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' This snap to the exact position is needed because every
                                    ' later neighbour and overlap check compares coordinates with
                                    ' plain equality, not with a tolerance.
                                    triangle10_6.Top = ctrl.Top
                                    triangle10_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state this handler uses to recognise placed pieces.
                                    triangle10_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A side whose colour does not match sends the piece to
                                    ' triangle10_1's position. The handler exits without opening a
                                    ' window or raising the counter, and no other placement is
                                    ' tried.
                                    triangle10_6.Top = triangle10_1.Top
                                    triangle10_6.Left = triangle10_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' This looks for a second placed piece exactly 30 pixels to the right of the snapped
        ' piece, whose g side must touch this piece.
        If trg1 = 1 Then 'on check si le deuxieme triangle de gauche est collé
            '<!--deuxieme triangle a gauche-->-----------------------------------------------------------------------------------------------------------------
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix "g" makes couleur_triangle read the left side of the
                                ' candidate neighbour.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here only because the snap above aligned
                                ' Top and Left exactly on the grid of placed pieces.
                                If triangle10_6.Left + 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then
                                    ' The neighbour's g side must carry code 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's number becomes the left operand of
                                        ' the second operation row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so a
                                        ' rejection here must re-enable it before sending it back
                                        ' home. Otherwise it would stay frozen at its home
                                        ' position.
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        triangle10_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '<!--troisieme triangle a gauche-->-----------------------------------------------------------------------------------------------------------------
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece directly above sits exactly 53 pixels higher at the
                                ' same Left, and its b side touches this piece's h side.
                                If triangle10_6.Top - 53 = ctrl3.Top And triangle10_6.Left = ctrl3.Left Then
                                    ' A bottom side is accepted with code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared with the left placement, and each
                                        ' placement sets it before reading it.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        triangle10_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '<!--quatrieme triangle à gauche-->----------------------------------------------------------------------------------------------------------
        For h = 1 To 61
            ' The overlap check uses only the even suffixes 2, 4 and 6. That set includes this
            ' piece's own name, which is why "triangle10_6" is excluded by name in the test below.
            ' It runs even when no snap happened.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Another placed piece at exactly the same position means the drop
                            ' would stack two pieces, so the piece is sent back and the handler
                            ' exits before any window opens.
                            If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then
                                triangle10_6.Enabled = True
                                triangle10_6.Top = triangle10_1.Top
                                triangle10_6.Left = triangle10_1.Left
                                triangle10_6.Enabled = True
                                Exit Sub
                            End If
                        End If 'enabled=false
                    End If 'ctrl=triangle
                Next
            Next
        Next
        ' Only a successful right-side snap reaches this point. Any neighbour rejection has
        ' already exited the handler.
        If trg1 = 1 Then
            calcul_seul_gauche = New calculseul
            calcul_seul_gauche.Show()
            ' Timer2 and valide are set only on the path that opens a calculation window.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves row 1's operands and sign as calculseul created them.
            If operation = 1 Then
                calcul_seul_gauche.chiffre1.Text = chiffre2d
                calcul_seul_gauche.chiffre2.Text = chiffre1g
                calcul_seul_gauche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number is written first. For example, chiffre2d = 5 and chiffre1g = 3
                ' shows "5 - 3", while chiffre2d = 2 shows "3 - 2". Equal values take the Else
                ' branch, which has the same effect.
                If chiffre2d > chiffre1g Then
                    calcul_seul_gauche.chiffre1.Text = chiffre2d
                    calcul_seul_gauche.chiffre2.Text = chiffre1g
                Else
                    calcul_seul_gauche.chiffre1.Text = chiffre1g
                    calcul_seul_gauche.chiffre2.Text = chiffre2d
                End If
                calcul_seul_gauche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 falls in [1, 3) and Int gives 1 or 2. This makes each operand order
                ' equally likely for multiplication.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul_gauche.chiffre1.Text = chiffre2d
                    calcul_seul_gauche.chiffre2.Text = chiffre1g
                Else
                    calcul_seul_gauche.chiffre1.Text = chiffre1g
                    calcul_seul_gauche.chiffre2.Text = chiffre2d
                End If
                calcul_seul_gauche.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction and shows ":" as its
                ' sign.
                If chiffre2d > chiffre1g Then
                    calcul_seul_gauche.chiffre1.Text = chiffre2d
                    calcul_seul_gauche.chiffre2.Text = chiffre1g
                Else
                    calcul_seul_gauche.chiffre1.Text = chiffre1g
                    calcul_seul_gauche.chiffre2.Text = chiffre2d
                End If
                calcul_seul_gauche.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g-side number with this piece's own d number, 2.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul_gauche.chiffre3.Text = chiffre3g
                    calcul_seul_gauche.chiffre4.Text = chiffre1d
                    calcul_seul_gauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul_gauche.chiffre3.Text = chiffre3g
                        calcul_seul_gauche.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul_gauche.chiffre3.Text = chiffre1d
                        calcul_seul_gauche.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul_gauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul_gauche.chiffre3.Text = chiffre3g
                        calcul_seul_gauche.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul_gauche.chiffre3.Text = chiffre1d
                        calcul_seul_gauche.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul_gauche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul_gauche.chiffre3.Text = chiffre3g
                        calcul_seul_gauche.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul_gauche.chiffre3.Text = chiffre1d
                        calcul_seul_gauche.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul_gauche.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the number from the piece above with this piece's own h number, 7.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul_gauche.chiffre5.Text = chiffre4b
                    calcul_seul_gauche.chiffre6.Text = chiffre1h
                    calcul_seul_gauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul_gauche.chiffre5.Text = chiffre4b
                        calcul_seul_gauche.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul_gauche.chiffre5.Text = chiffre1h
                        calcul_seul_gauche.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul_gauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul_gauche.chiffre5.Text = chiffre4b
                        calcul_seul_gauche.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul_gauche.chiffre5.Text = chiffre1h
                        calcul_seul_gauche.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul_gauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul_gauche.chiffre5.Text = chiffre4b
                        calcul_seul_gauche.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul_gauche.chiffre5.Text = chiffre1h
                        calcul_seul_gauche.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul_gauche.signe3.Text = ":"
                End If
            End If
            ' An absent neighbour fills its row with "/" and disables the result box, so nothing
            ' can be entered for that row.
            If trd1 = 0 Then
                calcul_seul_gauche.chiffre3.Text = "/"
                calcul_seul_gauche.chiffre4.Text = "/"
                calcul_seul_gauche.resultat2.Text = "/"
                calcul_seul_gauche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_seul_gauche.chiffre5.Text = "/"
                calcul_seul_gauche.chiffre6.Text = "/"
                calcul_seul_gauche.resultat3.Text = "/"
                calcul_seul_gauche.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent, leaving a single
            ' operation in the window.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul_gauche.total.Text = "/"
                calcul_seul_gauche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the same nombrechiffre prefix is written before each
            ' operand label that belongs to a row actually in use. Labels m1 and m2 are always
            ' filled.
            If chiffremultiple = 1 Then
                calcul_seul_gauche.m1.Text = nombrechiffre & " x"
                calcul_seul_gauche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul_gauche.m3.Text = nombrechiffre & " x"
                    calcul_seul_gauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_seul_gauche.m5.Text = nombrechiffre & " x"
                    calcul_seul_gauche.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' The second placement is tried only when nothing fell within tolerance for the right-side
        ' placement. It mirrors that placement: the piece goes 30 pixels to the left of a placed
        ' piece.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the placed piece's g side is tested, since this piece will
                                ' sit to its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is ctrl.Left - 30. For example, ctrl at Left 130
                                ' gives 100, so a drop at Left 92 (an 8-pixel difference) snaps,
                                ' while one at 85 does not.
                                If triangle10_6.Top - ctrl.Top <= 10 And triangle10_6.Top - ctrl.Top >= -10 And triangle10_6.Left - (ctrl.Left - 30) <= 10 And triangle10_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The left side must carry code 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_6.Top = ctrl.Top
                                        triangle10_6.Left = ctrl.Left - 30
                                        triangle10_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never reset in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' This looks for a neighbour exactly 30 pixels further left, whose d side touches this
            ' piece's g side.
            If trg2 = 1 Then 'on check si le deuxieme triangle de gauche est collé
                '<!--deuxieme triangle a gauche-->-----------------------------------------------------------------------------------------------------------------
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The suffix "d" reads that neighbour's right side.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle10_6.Left - 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' As in the first placement, the piece above must sit exactly 53 pixels higher at the
            ' same Left.
            If trg2 = 1 Then
                '<!--troisieme triangle a gauche-->-----------------------------------------------------------------------------------------------------------------
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle10_6.Top - 53 = ctrl3.Top And triangle10_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '<!--quatrieme triangle à gauche-->----------------------------------------------------------------------------------------------------------
            For h = 1 To 61
                ' This is the same stacking check as in the first placement, repeated here because
                ' the piece may have moved in this branch.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then
                                    triangle10_6.Enabled = True
                                    triangle10_6.Top = triangle10_1.Top
                                    triangle10_6.Left = triangle10_1.Left
                                    triangle10_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this window, row 1 pairs the snapped neighbour's g number with this piece's d
            ' number, row 2 pairs the far-left neighbour's d number with this piece's g number,
            ' and row 3 pairs the piece above with this piece's h number.
            If trg2 = 1 Then
                calcul_seul_droite = New calculseul
                calcul_seul_droite.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul_seul_droite.chiffre1.Text = chiffre2g
                    calcul_seul_droite.chiffre2.Text = chiffre1d
                    calcul_seul_droite.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' This is the larger-first rule again. chiffre2g = 4 against chiffre1d = 2
                    ' shows "4 - 2".
                    If chiffre2g > chiffre1d Then
                        calcul_seul_droite.chiffre1.Text = chiffre2g
                        calcul_seul_droite.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul_droite.chiffre1.Text = chiffre1d
                        calcul_seul_droite.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul_droite.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul_droite.chiffre1.Text = chiffre2g
                        calcul_seul_droite.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul_droite.chiffre1.Text = chiffre1d
                        calcul_seul_droite.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul_droite.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul_droite.chiffre1.Text = chiffre2g
                        calcul_seul_droite.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul_droite.chiffre1.Text = chiffre1d
                        calcul_seul_droite.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul_droite.signe1.Text = ":"
                End If

                ' Row 2 here holds the left neighbour found at Left - 30.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seul_droite.chiffre3.Text = chiffre3d
                        calcul_seul_droite.chiffre4.Text = chiffre1g
                        calcul_seul_droite.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul_droite.chiffre3.Text = chiffre3d
                            calcul_seul_droite.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul_droite.chiffre3.Text = chiffre1g
                            calcul_seul_droite.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul_droite.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul_droite.chiffre3.Text = chiffre3d
                            calcul_seul_droite.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul_droite.chiffre3.Text = chiffre1g
                            calcul_seul_droite.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul_droite.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul_droite.chiffre3.Text = chiffre3d
                            calcul_seul_droite.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul_droite.chiffre3.Text = chiffre1g
                            calcul_seul_droite.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul_droite.signe2.Text = ":"
                    End If
                End If
                ' Row 3 reuses chiffre4b, which was set in this branch by the check for a piece
                ' above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul_droite.chiffre5.Text = chiffre4b
                        calcul_seul_droite.chiffre6.Text = chiffre1h
                        calcul_seul_droite.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul_droite.chiffre5.Text = chiffre4b
                            calcul_seul_droite.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul_droite.chiffre5.Text = chiffre1h
                            calcul_seul_droite.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul_droite.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul_droite.chiffre5.Text = chiffre4b
                            calcul_seul_droite.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul_droite.chiffre5.Text = chiffre1h
                            calcul_seul_droite.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul_droite.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul_droite.chiffre5.Text = chiffre4b
                            calcul_seul_droite.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul_droite.chiffre5.Text = chiffre1h
                            calcul_seul_droite.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul_droite.signe3.Text = ":"
                    End If
                End If
                ' The same placeholder rules apply as in the first window.
                If trd2 = 0 Then
                    calcul_seul_droite.chiffre3.Text = "/"
                    calcul_seul_droite.chiffre4.Text = "/"
                    calcul_seul_droite.resultat2.Text = "/"
                    calcul_seul_droite.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_seul_droite.chiffre5.Text = "/"
                    calcul_seul_droite.chiffre6.Text = "/"
                    calcul_seul_droite.resultat3.Text = "/"
                    calcul_seul_droite.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul_droite.total.Text = "/"
                    calcul_seul_droite.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same row presence as the first window.
                If chiffremultiple = 1 Then
                    calcul_seul_droite.m1.Text = nombrechiffre & " x"
                    calcul_seul_droite.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seul_droite.m3.Text = nombrechiffre & " x"
                        calcul_seul_droite.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul_droite.m5.Text = nombrechiffre & " x"
                        calcul_seul_droite.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The third placement, below a placed piece, is tried only when neither side placement
        ' found a piece within tolerance.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed piece's b side is tested, since this piece will sit
                                ' under it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target Top is ctrl.Top + 53. For example, ctrl.Top = 100
                                ' gives 153, so a drop at Top 160 leaves 160 - 100 - 53 = 7 and is
                                ' accepted. Left must be within ±10 of ctrl.Left.
                                If triangle10_6.Top - ctrl.Top - 53 <= 10 And triangle10_6.Top - ctrl.Top - 53 >= -10 And triangle10_6.Left - ctrl.Left <= 10 And triangle10_6.Left - ctrl.Left >= -10 Then
                                    ' The bottom side must carry code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps exactly 53 pixels below and flush on
                                        ' Left, which the exact-equality neighbour checks below
                                        ' rely on.
                                        triangle10_6.Top = ctrl.Top + 53
                                        triangle10_6.Left = ctrl.Left
                                        triangle10_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' After snapping below, a neighbour exactly 30 pixels to the left is tested on its d
            ' side.
            If trg3 = 1 Then 'on check si le deuxieme triangle de gauche est collé
                '<!--deuxieme triangle a gauche-->-----------------------------------------------------------------------------------------------------------------
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle10_6.Left - 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 pixels to the right is tested on its g side. Its result is
            ' stored in trh3 and chiffre4g and shown in row 3. No piece above is checked in this
            ' placement.
            If trg3 = 1 Then
                '<!--troisieme triangle a droite-->-----------------------------------------------------------------------------------------------------------------
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The comparison uses this piece's snapped Left plus 30 with
                                    ' the same Top.
                                    If triangle10_6.Left + 30 = ctrl3.Left And triangle10_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '<!--quatrieme triangle à gauche-->----------------------------------------------------------------------------------------------------------
            For h = 1 To 61
                ' This is the same stacking check as in the other two placements.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then
                                    triangle10_6.Enabled = True
                                    triangle10_6.Top = triangle10_1.Top
                                    triangle10_6.Left = triangle10_1.Left
                                    triangle10_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this window, row 1 pairs the number from the piece above with this piece's h
            ' number, row 2 pairs the left neighbour's d number with this piece's g number, and
            ' row 3 pairs the right neighbour's g number with this piece's d number.
            If trg3 = 1 Then
                calcul_seul_haut = New calculseul
                calcul_seul_haut.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul_seul_haut.chiffre1.Text = chiffre2b
                    calcul_seul_haut.chiffre2.Text = chiffre1h
                    calcul_seul_haut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 9 against chiffre1h = 7 shows "9 - 7", while
                    ' chiffre2b = 4 shows "7 - 4".
                    If chiffre2b > chiffre1h Then
                        calcul_seul_haut.chiffre1.Text = chiffre2b
                        calcul_seul_haut.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul_haut.chiffre1.Text = chiffre1h
                        calcul_seul_haut.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul_haut.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul_haut.chiffre1.Text = chiffre2b
                        calcul_seul_haut.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul_haut.chiffre1.Text = chiffre1h
                        calcul_seul_haut.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul_haut.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul_haut.chiffre1.Text = chiffre2b
                        calcul_seul_haut.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul_haut.chiffre1.Text = chiffre1h
                        calcul_seul_haut.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul_haut.signe1.Text = ":"
                End If

                ' Row 2 uses chiffre3d, which was set in this branch by the left-neighbour check.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul_haut.chiffre3.Text = chiffre3d
                        calcul_seul_haut.chiffre4.Text = chiffre1g
                        calcul_seul_haut.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul_haut.chiffre3.Text = chiffre3d
                            calcul_seul_haut.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul_haut.chiffre3.Text = chiffre1g
                            calcul_seul_haut.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul_haut.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul_haut.chiffre3.Text = chiffre3d
                            calcul_seul_haut.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul_haut.chiffre3.Text = chiffre1g
                            calcul_seul_haut.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul_haut.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul_haut.chiffre3.Text = chiffre3d
                            calcul_seul_haut.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul_haut.chiffre3.Text = chiffre1g
                            calcul_seul_haut.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul_haut.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses chiffre4g and chiffre1d here, unlike the other two windows, where row
                ' 3 holds the piece above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul_haut.chiffre5.Text = chiffre4g
                        calcul_seul_haut.chiffre6.Text = chiffre1d
                        calcul_seul_haut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul_haut.chiffre5.Text = chiffre4g
                            calcul_seul_haut.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul_haut.chiffre5.Text = chiffre1d
                            calcul_seul_haut.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul_haut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul_haut.chiffre5.Text = chiffre4g
                            calcul_seul_haut.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul_haut.chiffre5.Text = chiffre1d
                            calcul_seul_haut.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul_haut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul_haut.chiffre5.Text = chiffre4g
                            calcul_seul_haut.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul_haut.chiffre5.Text = chiffre1d
                            calcul_seul_haut.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul_haut.signe3.Text = ":"
                    End If
                End If
                ' The same placeholder rules apply as in the other windows.
                If trd3 = 0 Then
                    calcul_seul_haut.chiffre3.Text = "/"
                    calcul_seul_haut.chiffre4.Text = "/"
                    calcul_seul_haut.resultat2.Text = "/"
                    calcul_seul_haut.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul_haut.chiffre5.Text = "/"
                    calcul_seul_haut.chiffre6.Text = "/"
                    calcul_seul_haut.resultat3.Text = "/"
                    calcul_seul_haut.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul_haut.total.Text = "/"
                    calcul_seul_haut.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow row presence as in the other windows.
                If chiffremultiple = 1 Then
                    calcul_seul_haut.m1.Text = nombrechiffre & " x"
                    calcul_seul_haut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul_haut.m3.Text = nombrechiffre & " x"
                        calcul_seul_haut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul_haut.m5.Text = nombrechiffre & " x"
                        calcul_seul_haut.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' Nothing fell within tolerance in any placement, so the piece returns to triangle10_1's
        ' position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_6.Top = triangle10_1.Top
            triangle10_6.Left = triangle10_1.Left
        End If
        ' The counter rises only for a drop that passed every colour and overlap check, since
        ' every rejection path exits before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
