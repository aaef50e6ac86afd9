' Handles the release of the draggable tile triangle27_2 on Panel1. A right release swaps it for
' triangle27_3, while a left release tries to attach it edge to edge to an already placed tile
' with an odd suffix. Three sides are tried in a fixed order, labelled "à droite", "à gauche" and
' "en haut", and each later side runs only when no earlier side snapped. Each side first snaps to
' a candidate, then checks two exact neighbour positions. It asks couleur_triangle for a colour
' code, which must fit that edge, and asks chiffrage for a value. An accepted drop opens one
' calculseul window with up to three operand pairs and increments the shared placement counter; a
' rejected one sends the tile back to triangle27_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only button values 1 and 2 are told apart. Any other release skips the right-button swap,
    ''' leaves _mouseDown as it was and still runs every placement check below.
    ''' </summary>
    Private Sub triangle27_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_2.MouseUpEvent
        ' All three variables are calculseul. The side sections exclude each other, because each
        ' later one needs every earlier trg flag at 0, so at most one of these windows is opened
        ' per release.
        Dim tablissimauto, tablissimauto2, tablissimauto3 As calculseul
        ' Right button hides this tile and shows triangle27_3 in its place. The drop checks below do
        ' not run after a right release.
        If e.button = 2 Then
            triangle27_2.Visible = False
            triangle27_3.Visible = True
            ' BringToFront draws the replacement tile above any control overlapping it in the same
            ' container.
            triangle27_3.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags, like every chiffre, couleur and loop name used below, are class-level
        ' rather than local, so values from an earlier release would leak in without this reset.
        ' trg marks the snap of a side section, and trd and trh mark its second and third
        ' neighbour. Every later branch tests them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own operands, and which one is used depends on the touching edge. A
        ' right snap pairs its neighbour with chiffre1g = 7, a left snap with chiffre1d = 4 and a
        ' top snap with chiffre1h = 5.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1h = 5

        '
        ' à droite
        '
        For a = 1 To 61
            ' Candidates are found by building names, not by walking types. For a from 1 to 61 and
            ' b in 1, 3 and 5, the name "triangle{a}_{b}" is built and Panel1.Controls is scanned
            ' for it: 183 names, each checked against every control. triangle27_2 itself has an
            ' even suffix, so it is never its own candidate.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the marker this handler uses for a tile already on
                        ' the board, because a snap disables the tile and a rejection re-enables
                        ' it. The height test accepts only drops whose Top lies more than one
                        ' triangle1_1 height above socle1's Top.
                        If ctrl.Enabled = False And triangle27_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. For example, "triangle12_3" gives "12_3", so couleur1
                            ' becomes "coul12_3d". couleur_triangle runs for every placed
                            ' candidate, even one far from the drop, and couleur is read right
                            ' after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the tile must lie within 10 px, on both axes, of the
                            ' spot 30 px right of the candidate. With the candidate at Left 100,
                            ' Top 200 and a drop at Left 135, Top 195, the offsets are 5 and −5,
                            ' so the tile snaps to Left 130, Top 200. A drop at Left 141 is off by
                            ' 11, so this candidate is ignored.
                            If triangle27_2.Top - ctrl.Top <= 10 And triangle27_2.Top - ctrl.Top >= -10 And triangle27_2.Left - (ctrl.Left + 30) <= 10 And triangle27_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this edge only colour codes 1 and 4 are accepted. Code 4 is
                                ' accepted by all nine checks in the handler; the others take 3 or
                                ' 4, or 2 or 4.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage runs on the same "coul…d" name, and its result is
                                    ' read from chiffred and kept as chiffre2d for row 1.
                                    ' Disabling the tile afterwards marks it as placed, which is
                                    ' what the Enabled = False tests look for.
                                    chiffre2d = chiffred
                                    triangle27_2.Top = ctrl.Top
                                    triangle27_2.Left = ctrl.Left + 30
                                    triangle27_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A candidate inside the window but with the wrong colour
                                    ' aborts the whole release. The tile goes back to
                                    ' triangle27_1's position, and no other side, neighbour test
                                    ' or counter update runs.
                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second pass: now that the tile has snapped, look for a placed odd tile at exactly
        ' tile.Left + 30 and the same Top, on the far side from the snap candidate. For example, a
        ' tile snapped to Left 130 looks for Left 160. Exact equality is required here, unlike the
        ' ±10 px window of the first pass.
        If trg1 = 1 Then ' le alvatra est posé à droite si trg1=1
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle27_2.Left + 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
                                    ' A fitting "g" code (3 or 4) gives chiffre3g and sets trd1,
                                    ' which enables row 2. A wrong code undoes the whole placement
                                    ' and restores Enabled = True on the tile.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        triangle27_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '
        ' à droite suite
        '
        If trg1 = 1 Then ' le alvatra est posé à droite si trg1=1
            ' Third pass: a placed odd tile whose Top is exactly 53 less at the same Left, which
            ' is directly above on screen because Top grows downward. For example, a tile at Top
            ' 200, Left 130 looks for Top 147, Left 130. Codes 2 or 4 from the "b" name give
            ' chiffre4b and trh1.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle27_2.Top - 53 = ctrl3.Top And triangle27_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        triangle27_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '
        ' à droite suite
        '
        For h = 1 To 61
            ' Overlap test against even-suffixed tiles (2, 4 and 6). If a placed one sits at
            ' exactly the tile's Top and Left, the drop is undone. This test runs even when trg1
            ' is 0, so it then checks the raw drop position. The name test is needed because
            ' triangle27_2 is in this range and was just disabled by a snap.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                triangle27_2.Enabled = True
                                triangle27_2.Top = triangle27_1.Top
                                triangle27_2.Left = triangle27_1.Left
                                triangle27_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-side window. Timer2 is enabled and valide.Text is set to "1" every time this
        ' handler opens a calculseul window. Row 1 pairs chiffre2d with chiffre1g. For an
        ' operation outside 1 to 4, chiffre1, chiffre2 and signe1 are left untouched.
        If trg1 = 1 Then
            tablissimauto = New calculseul
            tablissimauto.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            If operation = 1 Then
                tablissimauto.chiffre1.Text = chiffre2d
                tablissimauto.chiffre2.Text = chiffre1g
                tablissimauto.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction, whichever value compares greater goes first. For example,
                    ' chiffre2d = 3 and chiffre1g = 7 show "7 - 3". Equal values take the else
                    ' branch, which shows the same digits.
                    If chiffre2d > chiffre1g Then
                        tablissimauto.chiffre1.Text = chiffre2d
                        tablissimauto.chiffre2.Text = chiffre1g
                    Else
                        tablissimauto.chiffre1.Text = chiffre1g
                        tablissimauto.chiffre2.Text = chiffre2d
                    End If
                    tablissimauto.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3), and Int
                        ' gives 1 or 2 with about equal odds. For example, Rnd = 0.73 gives 2.46,
                        ' so mul is 2 and chiffre1g is shown first. The product is the same in
                        ' either order.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            tablissimauto.chiffre1.Text = chiffre2d
                            tablissimauto.chiffre2.Text = chiffre1g
                        Else
                            tablissimauto.chiffre1.Text = chiffre1g
                            tablissimauto.chiffre2.Text = chiffre2d
                        End If
                        tablissimauto.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division orders the operands like subtraction. For example, 8 and 4
                            ' show "8 : 4" whichever neighbour supplied the 8.
                            If chiffre2d > chiffre1g Then
                                tablissimauto.chiffre1.Text = chiffre2d
                                tablissimauto.chiffre2.Text = chiffre1g
                            Else
                                tablissimauto.chiffre1.Text = chiffre1g
                                tablissimauto.chiffre2.Text = chiffre2d
                            End If
                            tablissimauto.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when the far-side neighbour matched (trd1 = 1). It pairs
            ' chiffre3g with chiffre1d, using the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    tablissimauto.chiffre3.Text = chiffre3g
                    tablissimauto.chiffre4.Text = chiffre1d
                    tablissimauto.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            tablissimauto.chiffre3.Text = chiffre3g
                            tablissimauto.chiffre4.Text = chiffre1d
                        Else
                            tablissimauto.chiffre3.Text = chiffre1d
                            tablissimauto.chiffre4.Text = chiffre3g
                        End If
                        tablissimauto.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each row draws its own mul, so rows of one window can show their
                            ' factors in different orders.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                tablissimauto.chiffre3.Text = chiffre3g
                                tablissimauto.chiffre4.Text = chiffre1d
                            Else
                                tablissimauto.chiffre3.Text = chiffre1d
                                tablissimauto.chiffre4.Text = chiffre3g
                            End If
                            tablissimauto.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    tablissimauto.chiffre3.Text = chiffre3g
                                    tablissimauto.chiffre4.Text = chiffre1d
                                Else
                                    tablissimauto.chiffre3.Text = chiffre1d
                                    tablissimauto.chiffre4.Text = chiffre3g
                                End If
                                tablissimauto.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 comes from the neighbour above (trh1) and pairs chiffre4b with chiffre1h = 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    tablissimauto.chiffre5.Text = chiffre4b
                    tablissimauto.chiffre6.Text = chiffre1h
                    tablissimauto.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            tablissimauto.chiffre5.Text = chiffre4b
                            tablissimauto.chiffre6.Text = chiffre1h
                        Else
                            tablissimauto.chiffre5.Text = chiffre1h
                            tablissimauto.chiffre6.Text = chiffre4b
                        End If
                        tablissimauto.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                tablissimauto.chiffre5.Text = chiffre4b
                                tablissimauto.chiffre6.Text = chiffre1h
                            Else
                                tablissimauto.chiffre5.Text = chiffre1h
                                tablissimauto.chiffre6.Text = chiffre4b
                            End If
                            tablissimauto.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    tablissimauto.chiffre5.Text = chiffre4b
                                    tablissimauto.chiffre6.Text = chiffre1h
                                Else
                                    tablissimauto.chiffre5.Text = chiffre1h
                                    tablissimauto.chiffre6.Text = chiffre4b
                                End If
                                tablissimauto.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row without a matched neighbour is shown as "/" and its result box is disabled, so
            ' only rows backed by a neighbour stay enabled.
            If trd1 = 0 Then
                tablissimauto.chiffre3.Text = "/"
                tablissimauto.chiffre4.Text = "/"
                tablissimauto.resultat2.Text = "/"
                tablissimauto.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                tablissimauto.chiffre5.Text = "/"
                tablissimauto.chiffre6.Text = "/"
                tablissimauto.resultat3.Text = "/"
                tablissimauto.resultat3.Enabled = False
            End If
            ' When neither extra row exists, the total box is blanked and disabled too, so a total
            ' stays enabled only when at least two rows are filled.
            If trd1 = 0 And trh1 = 0 Then
                tablissimauto.total.Text = "/"
                tablissimauto.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets a prefix label; for example,
            ' nombrechiffre = 10 gives "10 x". Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                tablissimauto.m1.Text = nombrechiffre & " x"
                tablissimauto.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    tablissimauto.m3.Text = nombrechiffre & " x"
                    tablissimauto.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    tablissimauto.m5.Text = nombrechiffre & " x"
                    tablissimauto.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '
        ' à gauche
        '
        If trg1 = 0 Then
            ' "à gauche" mirrors the right side and runs only when no right snap happened. The
            ' target is 30 px left of the candidate. With the candidate at Left 100 and a drop at
            ' Left 64, the offset is 64 − 70 = −6, so the tile moves to Left 70.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle27_2.Top - ctrl.Top <= 10 And triangle27_2.Top - ctrl.Top >= -10 And triangle27_2.Left - (ctrl.Left - 30) <= 10 And triangle27_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the "g" name must give code 3 or 4, and chiffreg
                                    ' becomes chiffre2g. This is the only branch that sets gauche,
                                    ' a class-level flag that the handler never clears.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' The snap sets exact coordinates, which the
                                        ' exact-equality neighbour passes below rely on.
                                        triangle27_2.Top = ctrl.Top
                                        triangle27_2.Left = ctrl.Left - 30
                                        triangle27_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' The tile is still enabled here: this pass disables it
                                        ' only after an accepted snap, so a rejection only moves
                                        ' it back.
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                ' The far-side neighbour is now exactly 30 px further left at the same Top. A "d"
                ' code of 1 or 4 gives chiffre3d and sets trd2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_2.Left - 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '
            ' à gauche suite
            '
            If trg2 = 1 Then
                ' The neighbour above is found as on the right side: Top exactly 53 less and the
                ' same Left, with "b" codes 2 or 4. It writes the same chiffre4b field the right
                ' side uses.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle27_2.Top - 53 = ctrl3.Top And triangle27_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '
            ' à gauche suite
            '
            For h = 1 To 61
                ' When the left side snapped, this checks the new position. Otherwise it repeats
                ' the earlier test on an unchanged position, which passed before.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                    triangle27_2.Enabled = True
                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    triangle27_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-side window. Row 1 pairs chiffre2g with chiffre1d = 4, row 2 pairs chiffre3d
            ' with chiffre1g = 7, and row 3 pairs chiffre4b with chiffre1h = 5. This is the right
            ' side's pairing with the g and d operands swapped.
            If trg2 = 1 Then
                tablissimauto2 = New calculseul
                tablissimauto2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    tablissimauto2.chiffre1.Text = chiffre2g
                    tablissimauto2.chiffre2.Text = chiffre1d
                    tablissimauto2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' As on the right, for subtraction and division the operand that compares
                        ' greater goes first, e.g. chiffre2g = 9 and chiffre1d = 4 give "9 - 4".
                        If chiffre2g > chiffre1d Then
                            tablissimauto2.chiffre1.Text = chiffre2g
                            tablissimauto2.chiffre2.Text = chiffre1d
                        Else
                            tablissimauto2.chiffre1.Text = chiffre1d
                            tablissimauto2.chiffre2.Text = chiffre2g
                        End If
                        tablissimauto2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                tablissimauto2.chiffre1.Text = chiffre2g
                                tablissimauto2.chiffre2.Text = chiffre1d
                            Else
                                tablissimauto2.chiffre1.Text = chiffre1d
                                tablissimauto2.chiffre2.Text = chiffre2g
                            End If
                            tablissimauto2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    tablissimauto2.chiffre1.Text = chiffre2g
                                    tablissimauto2.chiffre2.Text = chiffre1d
                                Else
                                    tablissimauto2.chiffre1.Text = chiffre1d
                                    tablissimauto2.chiffre2.Text = chiffre2g
                                End If
                                tablissimauto2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 appears only when trd2 is set and uses chiffre1g as its own operand,
                ' because the far-left neighbour touches the opposite edge from row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        tablissimauto2.chiffre3.Text = chiffre3d
                        tablissimauto2.chiffre4.Text = chiffre1g
                        tablissimauto2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                tablissimauto2.chiffre3.Text = chiffre3d
                                tablissimauto2.chiffre4.Text = chiffre1g
                            Else
                                tablissimauto2.chiffre3.Text = chiffre1g
                                tablissimauto2.chiffre4.Text = chiffre3d
                            End If
                            tablissimauto2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    tablissimauto2.chiffre3.Text = chiffre3d
                                    tablissimauto2.chiffre4.Text = chiffre1g
                                Else
                                    tablissimauto2.chiffre3.Text = chiffre1g
                                    tablissimauto2.chiffre4.Text = chiffre3d
                                End If
                                tablissimauto2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        tablissimauto2.chiffre3.Text = chiffre3d
                                        tablissimauto2.chiffre4.Text = chiffre1g
                                    Else
                                        tablissimauto2.chiffre3.Text = chiffre1g
                                        tablissimauto2.chiffre4.Text = chiffre3d
                                    End If
                                    tablissimauto2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        tablissimauto2.chiffre5.Text = chiffre4b
                        tablissimauto2.chiffre6.Text = chiffre1h
                        tablissimauto2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                tablissimauto2.chiffre5.Text = chiffre4b
                                tablissimauto2.chiffre6.Text = chiffre1h
                            Else
                                tablissimauto2.chiffre5.Text = chiffre1h
                                tablissimauto2.chiffre6.Text = chiffre4b
                            End If
                            tablissimauto2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    tablissimauto2.chiffre5.Text = chiffre4b
                                    tablissimauto2.chiffre6.Text = chiffre1h
                                Else
                                    tablissimauto2.chiffre5.Text = chiffre1h
                                    tablissimauto2.chiffre6.Text = chiffre4b
                                End If
                                tablissimauto2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        tablissimauto2.chiffre5.Text = chiffre4b
                                        tablissimauto2.chiffre6.Text = chiffre1h
                                    Else
                                        tablissimauto2.chiffre5.Text = chiffre1h
                                        tablissimauto2.chiffre6.Text = chiffre4b
                                    End If
                                    tablissimauto2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The "/" blanking works as on the right side, using trd2 and trh2.
                If trd2 = 0 Then
                    tablissimauto2.chiffre3.Text = "/"
                    tablissimauto2.chiffre4.Text = "/"
                    tablissimauto2.resultat2.Text = "/"
                    tablissimauto2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    tablissimauto2.chiffre5.Text = "/"
                    tablissimauto2.chiffre6.Text = "/"
                    tablissimauto2.resultat3.Text = "/"
                    tablissimauto2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    tablissimauto2.total.Text = "/"
                    tablissimauto2.total.Enabled = False
                End If
                ' The prefixes follow the same rule, gated by trd2 and trh2.
                If chiffremultiple = 1 Then
                    tablissimauto2.m1.Text = nombrechiffre & " x"
                    tablissimauto2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        tablissimauto2.m3.Text = nombrechiffre & " x"
                        tablissimauto2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        tablissimauto2.m5.Text = nombrechiffre & " x"
                        tablissimauto2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '
        ' en haut
        '
        If trg1 = 0 And trg2 = 0 Then
            ' "en haut" runs only when neither side snapped. The candidate must lie 53 px above
            ' the drop spot at the same Left. With the candidate at Top 100, Left 60 and a drop at
            ' Top 160, Left 55, the offsets are 160−100−53 = 7 and −5, so the tile moves to Top
            ' 153, Left 60.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle27_2.Top - ctrl.Top - 53 <= 10 And triangle27_2.Top - ctrl.Top - 53 >= -10 And triangle27_2.Left - ctrl.Left <= 10 And triangle27_2.Left - ctrl.Left >= -10 Then
                                    ' The "b" name must give code 2 or 4, and the value goes to
                                    ' chiffre2b. This branch does not touch gauche.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle27_2.Top = ctrl.Top + 53
                                        triangle27_2.Left = ctrl.Left
                                        triangle27_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' With the tile under its candidate, its neighbours are sought at the same Top,
                ' first exactly 30 px to the left. A "d" code of 1 or 4 gives chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_2.Left - 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '
            ' en haut suite
            '
            If trg3 = 1 Then
                ' Then exactly 30 px to the right: a "g" code of 3 or 4 gives chiffre4g and trh3.
                ' In this section, trh3 therefore marks a side neighbour, not one above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle27_2.Left + 30 = ctrl3.Left And triangle27_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            '
            ' en haut suite
            '
            For h = 1 To 61
                ' Last overlap test, on the snapped position if the top pass snapped.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                    triangle27_2.Enabled = True
                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    triangle27_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Top window. Row 1 pairs chiffre2b with chiffre1h = 5, row 2 pairs chiffre3d with
            ' chiffre1g = 7, and row 3 pairs chiffre4g with chiffre1d = 4.
            If trg3 = 1 Then
                tablissimauto3 = New calculseul
                tablissimauto3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    tablissimauto3.chiffre1.Text = chiffre2b
                    tablissimauto3.chiffre2.Text = chiffre1h
                    tablissimauto3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            tablissimauto3.chiffre1.Text = chiffre2b
                            tablissimauto3.chiffre2.Text = chiffre1h
                        Else
                            tablissimauto3.chiffre1.Text = chiffre1h
                            tablissimauto3.chiffre2.Text = chiffre2b
                        End If
                        tablissimauto3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                tablissimauto3.chiffre1.Text = chiffre2b
                                tablissimauto3.chiffre2.Text = chiffre1h
                            Else
                                tablissimauto3.chiffre1.Text = chiffre1h
                                tablissimauto3.chiffre2.Text = chiffre2b
                            End If
                            tablissimauto3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    tablissimauto3.chiffre1.Text = chiffre2b
                                    tablissimauto3.chiffre2.Text = chiffre1h
                                Else
                                    tablissimauto3.chiffre1.Text = chiffre1h
                                    tablissimauto3.chiffre2.Text = chiffre2b
                                End If
                                tablissimauto3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 here shares chiffre3d with the left side's row 2; both set it in this
                ' release only through their own branch, since the sections are exclusive.
                If trd3 = 1 Then
                    If operation = 1 Then
                        tablissimauto3.chiffre3.Text = chiffre3d
                        tablissimauto3.chiffre4.Text = chiffre1g
                        tablissimauto3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                tablissimauto3.chiffre3.Text = chiffre3d
                                tablissimauto3.chiffre4.Text = chiffre1g
                            Else
                                tablissimauto3.chiffre3.Text = chiffre1g
                                tablissimauto3.chiffre4.Text = chiffre3d
                            End If
                            tablissimauto3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    tablissimauto3.chiffre3.Text = chiffre3d
                                    tablissimauto3.chiffre4.Text = chiffre1g
                                Else
                                    tablissimauto3.chiffre3.Text = chiffre1g
                                    tablissimauto3.chiffre4.Text = chiffre3d
                                End If
                                tablissimauto3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        tablissimauto3.chiffre3.Text = chiffre3d
                                        tablissimauto3.chiffre4.Text = chiffre1g
                                    Else
                                        tablissimauto3.chiffre3.Text = chiffre1g
                                        tablissimauto3.chiffre4.Text = chiffre3d
                                    End If
                                    tablissimauto3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 is fed by the right-hand neighbour, so its own operand is chiffre1d rather
                ' than chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        tablissimauto3.chiffre5.Text = chiffre4g
                        tablissimauto3.chiffre6.Text = chiffre1d
                        tablissimauto3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                tablissimauto3.chiffre5.Text = chiffre4g
                                tablissimauto3.chiffre6.Text = chiffre1d
                            Else
                                tablissimauto3.chiffre5.Text = chiffre1d
                                tablissimauto3.chiffre6.Text = chiffre4g
                            End If
                            tablissimauto3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    tablissimauto3.chiffre5.Text = chiffre4g
                                    tablissimauto3.chiffre6.Text = chiffre1d
                                Else
                                    tablissimauto3.chiffre5.Text = chiffre1d
                                    tablissimauto3.chiffre6.Text = chiffre4g
                                End If
                                tablissimauto3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        tablissimauto3.chiffre5.Text = chiffre4g
                                        tablissimauto3.chiffre6.Text = chiffre1d
                                    Else
                                        tablissimauto3.chiffre5.Text = chiffre1d
                                        tablissimauto3.chiffre6.Text = chiffre4g
                                    End If
                                    tablissimauto3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If
                ' Blanking and total rules are the same as in the other sections, using trd3 and
                ' trh3.
                If trd3 = 0 Then
                    tablissimauto3.chiffre3.Text = "/"
                    tablissimauto3.chiffre4.Text = "/"
                    tablissimauto3.resultat2.Text = "/"
                    tablissimauto3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    tablissimauto3.chiffre5.Text = "/"
                    tablissimauto3.chiffre6.Text = "/"
                    tablissimauto3.resultat3.Text = "/"
                    tablissimauto3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    tablissimauto3.total.Text = "/"
                    tablissimauto3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    tablissimauto3.m1.Text = nombrechiffre & " x"
                    tablissimauto3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        tablissimauto3.m3.Text = nombrechiffre & " x"
                        tablissimauto3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        tablissimauto3.m5.Text = nombrechiffre & " x"
                        tablissimauto3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No side accepted the drop, so the tile returns to triangle27_1's position. It is still
        ' enabled, because only a snap, which sets a trg flag, disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_2.Top = triangle27_1.Top
            triangle27_2.Left = triangle27_1.Left
        End If
        ' A placement counts once per release, however many neighbours matched. compteurtriangle
        ' is class-level, and its new value is written to compteur's Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
