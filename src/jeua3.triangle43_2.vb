' Handles the release of the draggable tile triangle43_2 on Panel1. A right release swaps it for
' triangle43_3. Any other release tries to lock the tile against a disabled tile already on the
' board, then opens a calculseul form showing the numbers on the touching sides. Three placements
' are tried in turn: to the right of a tile with an odd suffix, to its left, then below it; each
' later one runs only if the earlier ones set no flag. After a snap, the other sides are checked
' against neighbours at exact offsets, and a disabled even-suffix tile on the same spot cancels
' the move. Shared fields carry the work: couleur1 and chiffre are filled before couleur_triangle
' and chiffrage are called, whose answers are read back from couleur and chiffred, chiffreg or
' chiffreb.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle43_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_2.MouseUpEvent
        ' Button 2 brings triangle43_3 to the front in place of this tile, and button 1 ends
        ' the drag. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle43_2.Visible = False
            triangle43_3.Visible = True
            triangle43_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag; other non-right buttons still go through all
        ' the placement checks below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at zero. trg1, trg2 and trg3 mark which placement snapped (right
        ' of, left of, below a tile), and the trd and trh flags mark which further sides found a
        ' matching neighbour; the calculator and the counter at the end read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own numbers for its three sides; each is paired on the calculator with the
        ' number a neighbour shows on the facing side, for example chiffre1g with the right-side
        ' value of the tile this one sits to the right of.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1h = 3

        '-----------------------------------------------pour deplacer

        For a = 1 To 61
            ' Every name from triangle1_1 to triangle61_5 with an odd suffix (1, 3, 5) is built
            ' and looked up; names that match no control are simply skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                ' Each of the 183 names (61 × 3) triggers a full scan of Panel1.Controls for a
                ' control with exactly that name.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already fixed on the board, since
                        ' this handler disables triangle43_2 itself when it snaps; the Top test
                        ' only allows snapping while the tile is above socle1 by at least the
                        ' height of triangle1_1.
                        If ctrl.Enabled = False And triangle43_2.Top < (socle1.Top - triangle1_1.Height) Then
                            '--------------------------------------------------------premiere condit--
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' For a = 12 and b = 3 the name triangle12_3 gives Mid(..., 9, 12) =
                            ' 12_3, because position 9 is just past the eight letters of triangle,
                            ' so couleur1 becomes coul12_3d; couleur_triangle is called only after
                            ' that field is set, and the check below reads its answer from
                            ' couleur.
                            couleur_triangle()
                            ' Snap window: both offsets must be within ±10. Example: ctrl at Left
                            ' 100, Top 200 and the tile released at Left 135, Top 195 gives 135 -
                            ' 130 = 5 and 195 - 200 = -5, so it is taken and moved to Left 130,
                            ' Top 200.
                            If triangle43_2.Top - ctrl.Top <= 10 And triangle43_2.Top - ctrl.Top >= -10 And triangle43_2.Left - (ctrl.Left + 30) <= 10 And triangle43_2.Left - (ctrl.Left + 30) >= -10 Then '     **************deplacement clavier
                                ' Only couleur 1 or 4 lets this tile sit against the neighbour's
                                ' right side; any other value rejects the drop outright, even if a
                                ' later candidate would have fitted, because the Exit Sub ends the
                                ' whole handler.
                                If couleur = 1 Or couleur = 4 Then
                                    '--------------------------------------------------------seconde condition------------------triangle droit----
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must be set before chiffrage is called, which leaves
                                    ' the neighbour's right-side number in chiffred; it is copied
                                    ' at once into chiffre2d because the later passes call
                                    ' chiffrage again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact Top and Left written here are what the next passes
                                    ' compare against with plain equality, not with the ±10
                                    ' window.
                                    triangle43_2.Top = ctrl.Top
                                    triangle43_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, in the same way the
                                    ' scans above recognise other fixed tiles.
                                    triangle43_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection puts the tile back on top of triangle43_1 and
                                    ' skips the counter, and no calculator is opened.
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Both neighbour checks run only after the first pass found a snap, since they measure
        ' from the snapped position.
        If trg1 = 1 Then
            ' Second side after a right-of snap: an odd-suffix tile whose Left is exactly 30 more
            ' than this tile's, on the same Top, touches this tile's right side, so its left-side
            ' (g) colour and number are used.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For the tile snapped at Left 130, Top 200, the neighbour must
                                ' stand at exactly Left 160, Top 200.
                                If triangle43_2.Left + 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then ' voir les lignes du dessus
                                    ' The accepted colours here are 2 or 4, the mirror of the
                                    ' 1-or-4 rule used for a right side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row two of the calculator, and trd1
                                        ' switches that row on.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        ' The tile is re-enabled here because the first pass
                                        ' disabled it when it snapped; returning it to
                                        ' triangle43_1 also undoes that placement.
                                        triangle43_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '--------------------------------------------------------------------------------------triangle millieu en desous---------------
        If trg1 = 1 Then
            ' Third side after a right-of snap: an odd-suffix tile whose Top is exactly 53 less
            ' than this tile's, with the same Left, sits directly above, and its bottom (b) colour
            ' and number are read.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle43_2.Top - 53 = ctrl3.Top And triangle43_2.Left = ctrl3.Left Then '**********deplacement clavier
                                    ' Any couleur from 1 to 4 is accepted for a vertical contact;
                                    ' any other value sends the tile back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b and trh1 feed row three of the calculator.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left

                                        triangle43_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        '############################ verification de la position du triangle(triangle4) pour que le calculeur apparaisse au bon endroit############################
        For h = 1 To 61
            ' Occupancy check on names with even suffixes (2, 4, 6): a disabled one at exactly the
            ' same Top and Left means the spot is taken, so the drop is undone before any
            ' calculator opens. triangle43_2 falls in this range itself and is skipped by name.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' This check runs whatever the flags say, so even a tile that never
                            ' snapped is sent back if it sits exactly on a disabled even-suffix
                            ' tile.
                            If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then

                                ' The tile ends up enabled again and back on triangle43_1. The
                                ' chiffre fields filled above keep their values, but the handler
                                ' exits before any of them is shown.
                                triangle43_2.Enabled = True
                                triangle43_2.Top = triangle43_1.Top
                                triangle43_2.Left = triangle43_1.Left
                                triangle43_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next

        Next

        '###################################-calculeur droit############################################"
        If trg1 = 1 Then
            ' A new calculseul form opens on each successful right-of snap. Row one always pairs
            ' the neighbour's right-side number chiffre2d with this tile's left-side chiffre1g.
            Dim calculdroit As New calculseul
            calculdroit.Show()
            ' operation picks the sign: 1 is +, 2 is -, 3 is x, 4 is :. For subtraction and
            ' division the larger value by > goes first, so 7 and 3 give 7 - 3; on a tie the Else
            ' branch runs, which shows the same number either way.
            If operation = 1 Then
                calculdroit.chiffre1.Text = chiffre2d
                calculdroit.chiffre2.Text = chiffre1g
                calculdroit.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If
                calculdroit.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2, each about half the time. It only decides which factor is written first,
                ' which does not change the product.
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If
                calculdroit.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If
                calculdroit.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's left-side chiffre3g with this tile's
            ' right-side chiffre1d, using the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculdroit.chiffre3.Text = chiffre3g
                    calculdroit.chiffre4.Text = chiffre1d
                    calculdroit.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If
                    calculdroit.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If
                    calculdroit.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If
                    calculdroit.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the upper neighbour's bottom-side chiffre4b with this tile's
            ' top-side chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculdroit.chiffre5.Text = chiffre4b
                    calculdroit.chiffre6.Text = chiffre1h
                    calculdroit.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If
                    calculdroit.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If
                    calculdroit.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If
                    calculdroit.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are filled with / and their result boxes are disabled, so
            ' only the rows that were found can be answered.
            If trd1 = 0 Then
                calculdroit.chiffre3.Text = "/"
                calculdroit.chiffre4.Text = "/"
                calculdroit.resultat2.Text = "/"
                calculdroit.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculdroit.chiffre5.Text = "/"
                calculdroit.chiffre6.Text = "/"
                calculdroit.resultat3.Text = "/"
                calculdroit.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total is disabled as well, leaving only the
            ' row-one result.
            If trd1 = 0 And trh1 = 0 Then
                calculdroit.total.Text = "/"
                calculdroit.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each active row get nombrechiffre
            ' followed by x; for example, a nombrechiffre of 2 shows 2 x. The m labels of missing
            ' rows are left unchanged.
            If chiffremultiple = 1 Then
                calculdroit.m1.Text = nombrechiffre & " x"
                calculdroit.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculdroit.m3.Text = nombrechiffre & " x"
                    calculdroit.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculdroit.m5.Text = nombrechiffre & " x"
                    calculdroit.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '################################demarrage des programmes gauches
        If trg1 = 0 Then
            ' Left-of placement, tried only when no right-of snap happened: the target is 30 to
            ' the left of an odd-suffix tile, and that tile's left-side (g) colour decides, since
            ' this tile's right edge meets it.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and the tile released at Left
                                ' 64, Top 208 gives 64 - 70 = -6 and 208 - 200 = 8, both within
                                ' ±10, so it snaps to Left 70, Top 200.
                                If triangle43_2.Top - ctrl.Top <= 10 And triangle43_2.Top - ctrl.Top >= -10 And triangle43_2.Left - (ctrl.Left - 30) <= 10 And triangle43_2.Left - (ctrl.Left - 30) >= -10 Then '     **************deplacement clavier
                                    ' Colours 2 or 4 are accepted for a left side, the same rule
                                    ' as the right-of pass's second check.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes row one, set against this tile's
                                        ' right-side chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle43_2.Top = ctrl.Top
                                        triangle43_2.Left = ctrl.Left - 30
                                        triangle43_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour checks again measure from the exact snapped position, so they run only
            ' after a left-of snap.
            If trg2 = 1 Then
                ' Second side after a left-of snap: an odd-suffix tile exactly 30 further left on
                ' the same Top touches this tile's left side, so its right-side (d) values are
                ' read; for the tile at Left 70 that neighbour is at Left 40.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_2.Left - 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then ' voir les lignes du dessu
                                        ' Colours 1 or 4 are accepted, the rule for a right side.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d and trd2 feed row two, set against
                                            ' chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            ' This is the same undo as in the first pass; the
                                            ' counter is not touched.
                                            triangle43_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'verticale


            If trg2 = 1 Then
                ' The vertical check is the same as after a right-of snap and writes the same
                ' chiffre4b field, but sets trh2 instead of trh1.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle43_2.Top - 53 = ctrl3.Top And triangle43_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            '####################---deplacer le calculeur
            For h = 1 To 61
                ' The even-suffix occupancy check is repeated inside this branch so that it also
                ' covers the new position from a left-of snap before calculgauche is shown.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then
                                    triangle43_2.Enabled = True

                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    triangle43_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '###############################################---calculeur à gauche

            If trg2 = 1 Then
                ' calculgauche uses the same layout as the right-hand calculator but pairs
                ' chiffre2g with chiffre1d in row one, chiffre3d with chiffre1g in row two and
                ' chiffre4b with chiffre1h in row three.
                Dim calculgauche As New calculseul
                calculgauche.Show()
                If operation = 1 Then
                    calculgauche.chiffre1.Text = chiffre2g
                    calculgauche.chiffre2.Text = chiffre1d
                    calculgauche.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' As elsewhere, mul is 1 or 2 and only swaps the order of the two factors.
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre3.Text = chiffre3d
                        calculgauche.chiffre4.Text = chiffre1g
                        calculgauche.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                        calculgauche.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = ":"
                    End If
                End If
                ' Missing rows show / and are disabled, the same as for the right-hand calculator.
                If trd2 = 0 Then
                    calculgauche.chiffre3.Text = "/"
                    calculgauche.chiffre4.Text = "/"
                    calculgauche.resultat2.Text = "/"
                    calculgauche.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculgauche.chiffre5.Text = "/"
                    calculgauche.chiffre6.Text = "/"
                    calculgauche.resultat3.Text = "/"
                    calculgauche.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculgauche.total.Text = "/"
                    calculgauche.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rule: rows one and two-or-three get it
                ' only when their neighbour was found.
                If chiffremultiple = 1 Then
                    calculgauche.m1.Text = nombrechiffre & " x"
                    calculgauche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculgauche.m3.Text = nombrechiffre & " x"
                        calculgauche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculgauche.m5.Text = nombrechiffre & " x"
                        calculgauche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '-------------------------------------------------------demarrage des prog
        If (trg1 = 0 And (trg2 = 0)) Then
            ' Below placement, tried only when neither side placement snapped: the tile must land
            ' within ±10 of the spot 53 below an odd-suffix tile with the same Left. That tile's
            ' bottom (b) values are read, and any colour from 1 to 4 is accepted.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and the tile released at Left
                                ' 96, Top 259 gives 259 - 200 - 53 = 6 and 96 - 100 = -4, so it
                                ' snaps to Left 100, Top 253.
                                If triangle43_2.Top - ctrl.Top - 53 <= 10 And triangle43_2.Top - ctrl.Top - 53 >= -10 And triangle43_2.Left - ctrl.Left <= 10 And triangle43_2.Left - ctrl.Left >= -10 Then '     **************deplacement clavier
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b goes to row one, set against this tile's
                                        ' top-side chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle43_2.Top = ctrl.Top + 53
                                        triangle43_2.Left = ctrl.Left
                                        triangle43_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' With the tile snapped below, a tile exactly 30 to its left on the same Top is
                ' read by its right-side (d) values, with colours 1 or 4, filling chiffre3d and
                ' trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_2.Left - 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then ' voir les lignes du dessu
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '--------------------------------------------------------------------------------------triangle millieu en desous---------------
            If trg3 = 1 Then
                ' A tile exactly 30 to its right is read by its left-side (g) values, with colours
                ' 2 or 4, filling chiffre4g and trh3. Here the third row comes from a side
                ' neighbour, not from a tile above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_2.Left + 30 = ctrl3.Left And triangle43_2.Top = ctrl3.Top Then ' voir les lignes de mesure
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '################# ---------------------------deplacer le calculeur
            For h = 1 To 61
                ' This is the occupancy check after a below snap, with the same undo and exit
                ' before calculcentral is shown.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then
                                    triangle43_2.Enabled = True

                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    triangle43_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '###############################calculeur central
            If trg3 = 1 Then
                ' calculcentral pairs chiffre2b with chiffre1h in row one, chiffre3d with
                ' chiffre1g in row two and chiffre4g with chiffre1d in row three.
                Dim calculcentral As New calculseul
                calculcentral.Show()
                If operation = 1 Then
                    calculcentral.chiffre1.Text = chiffre2b
                    calculcentral.chiffre2.Text = chiffre1h
                    calculcentral.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculcentral.chiffre1.Text = chiffre2b
                        calculcentral.chiffre2.Text = chiffre1h
                    Else
                        calculcentral.chiffre1.Text = chiffre1h
                        calculcentral.chiffre2.Text = chiffre2b
                    End If
                    calculcentral.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' mul again only chooses which factor is shown first.
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculcentral.chiffre1.Text = chiffre2b
                        calculcentral.chiffre2.Text = chiffre1h
                    Else
                        calculcentral.chiffre1.Text = chiffre1h
                        calculcentral.chiffre2.Text = chiffre2b
                    End If
                    calculcentral.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculcentral.chiffre1.Text = chiffre2b
                        calculcentral.chiffre2.Text = chiffre1h
                    Else
                        calculcentral.chiffre1.Text = chiffre1h
                        calculcentral.chiffre2.Text = chiffre2b
                    End If
                    calculcentral.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculcentral.chiffre3.Text = chiffre3d
                        calculcentral.chiffre4.Text = chiffre1g
                        calculcentral.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculcentral.chiffre3.Text = chiffre3d
                            calculcentral.chiffre4.Text = chiffre1g
                        Else
                            calculcentral.chiffre3.Text = chiffre1g
                            calculcentral.chiffre4.Text = chiffre3d
                        End If
                        calculcentral.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculcentral.chiffre3.Text = chiffre3d
                            calculcentral.chiffre4.Text = chiffre1g
                        Else
                            calculcentral.chiffre3.Text = chiffre1g
                            calculcentral.chiffre4.Text = chiffre3d
                        End If
                        calculcentral.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculcentral.chiffre3.Text = chiffre3d
                            calculcentral.chiffre4.Text = chiffre1g
                        Else
                            calculcentral.chiffre3.Text = chiffre1g
                            calculcentral.chiffre4.Text = chiffre3d
                        End If
                        calculcentral.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculcentral.chiffre5.Text = chiffre4g
                        calculcentral.chiffre6.Text = chiffre1d
                        calculcentral.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculcentral.chiffre5.Text = chiffre4g
                            calculcentral.chiffre6.Text = chiffre1d
                        Else
                            calculcentral.chiffre5.Text = chiffre1d
                            calculcentral.chiffre6.Text = chiffre4g
                        End If
                        calculcentral.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculcentral.chiffre5.Text = chiffre4g
                            calculcentral.chiffre6.Text = chiffre1d
                        Else
                            calculcentral.chiffre5.Text = chiffre1d
                            calculcentral.chiffre6.Text = chiffre4g
                        End If
                        calculcentral.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculcentral.chiffre5.Text = chiffre4g
                            calculcentral.chiffre6.Text = chiffre1d
                        Else
                            calculcentral.chiffre5.Text = chiffre1d
                            calculcentral.chiffre6.Text = chiffre4g
                        End If
                        calculcentral.signe3.Text = ":"
                    End If
                End If
                ' Rows without neighbours are blanked and disabled, as in the other two
                ' calculators.
                If trd3 = 0 Then
                    calculcentral.chiffre3.Text = "/"
                    calculcentral.chiffre4.Text = "/"
                    calculcentral.resultat2.Text = "/"
                    calculcentral.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculcentral.chiffre5.Text = "/"
                    calculcentral.chiffre6.Text = "/"
                    calculcentral.resultat3.Text = "/"
                    calculcentral.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculcentral.total.Text = "/"
                    calculcentral.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculcentral.m1.Text = nombrechiffre & " x"
                    calculcentral.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculcentral.m3.Text = nombrechiffre & " x"
                        calculcentral.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculcentral.m5.Text = nombrechiffre & " x"
                        calculcentral.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '############################ remettre le triangle en position si "personne" n'est sous le triangle-----------------------------------
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            ' This is reached only when none of the three placements snapped: the tile goes back
            ' onto triangle43_1 with no calculator and no count.
            triangle43_2.Top = triangle43_1.Top
            triangle43_2.Left = triangle43_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' At most one of the three flags can be 1, since each later placement runs only when
            ' the earlier flags are 0, so the count rises by one per successful drop and is shown
            ' in compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
