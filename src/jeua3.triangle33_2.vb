' Handles the release of one draggable triangle tile on the jeua3 form and decides whether it
' joins the board. It searches Panel1 for placed (disabled) tiles named on the triangleN_M
' pattern: first for a neighbour on the tile's left, then on its right, then above it. It snaps
' the tile on the first side whose colour code fits, then checks the other touching sides the same
' way, and each matching side stores the two numbers that meet there. A calculseul form then lists
' one operation per matched side and the shared counter goes up. A colour mismatch or an overlap
' sends the tile back to the position of triangle33_1.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse button release over triangle33_2. The three phases below are exclusive:
    ''' the second runs only when the first left trg1 at 0, and the third only when trg1 and trg2
    ''' are both 0, so at most one calculseul form opens per release. Shared fields (couleur1,
    ''' chiffre, operation) are set just before couleur_triangle and chiffrage are called. Their
    ''' results are read back right after from couleur, chiffred, chiffreg and chiffreb, so each
    ''' assignment must stay ahead of its call.
    ''' </summary>
    Private Sub triangle33_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_2.MouseUpEvent
        ' The right button swaps this tile for triangle33_3 shown in front. The handler leaves here,
        ' so the placement checks below do not run for triangle33_2.
        If e.button = 2 Then
            triangle33_2.Visible = False
            triangle33_3.Visible = True
            triangle33_3.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears the drag flag, but the rest of the handler runs for any
        ' button other than the right one.
        If e.button = 1 Then
            _mouseDown = False 'représente la position du bouton gauche de la sourie qui est en baissée
        End If

        ' Clear the side flags from the previous release. The digit picks the phase: 1 snaps to a
        ' tile on the left, 2 to a tile on the right, 3 under a tile above. trg marks the snap
        ' itself, and trd and trh mark the two extra sides found afterwards; the later blocks and
        ' the final counter read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Numbers carried by this tile's own sides: g for left, d for right, h for top. They are
        ' fixed for triangle33_2 and are paired with a neighbour's number in each operation shown
        ' in calculseul.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 9
        ' Phase 1: look for a placed tile to the left. The two loops build 183 names, from
        ' triangle1_1, triangle1_3 and triangle1_5 up to triangle61_5, and compare each name with
        ' every control in Panel1, so only odd-suffixed tiles are candidates here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a tile already placed. The height test allows snapping
                        ' only while this tile's top is above socle1 by at least one tile height
                        ' (triangle1_1.Height); if the tile is released lower, this phase finds
                        ' nothing.
                        If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d", the name of that tile's right side.
                            ' couleur_triangle is called for each placed candidate, even those out
                            ' of reach, and its answer is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of 10 pixels each way around the slot just right of
                            ' ctrl, 30 pixels further along. Example: ctrl at Left 100, Top 200
                            ' and this tile released at Left 135, Top 195 gives 135 - 130 = 5 and
                            ' 195 - 200 = -5. Both are in range, so the tile moves to Left 130,
                            ' Top 200.
                            If triangle33_2.Top - ctrl.Top <= 10 And triangle33_2.Top - ctrl.Top >= -10 And triangle33_2.Left - (ctrl.Left + 30) <= 10 And triangle33_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted on every side; otherwise a right side must
                                ' be 2. The colour is judged only once the tile is within reach,
                                ' so a distant tile of the wrong colour does not stop the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage receives the side name through chiffre, and the
                                    ' right-side number is read back from chiffred. It becomes the
                                    ' neighbour's term of the first operation, facing chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle33_2.Top = ctrl.Top
                                    triangle33_2.Left = ctrl.Left + 30
                                    ' Disabled now counts this tile as placed, so later searches
                                    ' treat it like the others; that is why the overlap check
                                    ' below has to skip triangle33_2 by name.
                                    triangle33_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the tile goes back to the position of
                                    ' triangle33_1 and the handler stops, so no form opens and the
                                    ' counter is left unchanged.
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Second side, checked only after a snap: a placed odd tile immediately to the right.
        ' Exact equality is enough here because the tile now sits on the grid, 30 pixels left of
        ' that neighbour and at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle33_2.Left + 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                    ' A left side matches with colour 3 or 4; its number, read
                                    ' back through chiffreg, fills the second operation against
                                    ' chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clashing neighbour undoes the snap: the tile goes home
                                        ' and is enabled again, since it was disabled when
                                        ' snapped. The phase flags stay set, but the early exit
                                        ' skips both the form and the counter.
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        triangle33_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed odd tile directly above, whose bottom side (b) faces this tile's
        ' top.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Rows are 53 pixels apart. Example: this tile snapped at Top 253,
                                ' Left 130 matches a tile at Top 200, Left 130. That tile's bottom
                                ' colour must be 1 or 4, and its number goes to chiffre4b, paired
                                ' with chiffre1h.
                                If triangle33_2.Top - 53 = ctrl3.Top And triangle33_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        triangle33_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on even-suffixed tiles (_2, _4, _6), run whether or not a snap happened.
        ' If a placed one already sits exactly where this tile is, the drop is refused and the
        ' tile returns home, before any form or count.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' triangle33_2 is itself an even tile and is disabled after snapping,
                            ' so without the name test it could match its own position and undo a
                            ' successful drop.
                            If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                triangle33_2.Enabled = True
                                triangle33_2.Top = triangle33_1.Top
                                triangle33_2.Left = triangle33_1.Left
                                triangle33_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Build the exercise for phase 1. A new calculseul window is created and shown for each
        ' successful drop, then filled: row 1 holds the snapped side, and rows 2 and 3 hold the
        ' sides found afterwards.
        If trg1 = 1 Then
            Dim calculseul_frm As New calculseul
            calculseul_frm.Show()
            ' operation selects the arithmetic for all rows: 1 adds, 2 subtracts, 3 multiplies, 4
            ' divides. For any other value no number or sign is written into the filled rows.
            If operation = 1 Then
                calculseul_frm.chiffre1.Text = chiffre2d
                calculseul_frm.chiffre2.Text = chiffre1g
                calculseul_frm.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference does not drop below
                ' zero. With chiffre2d 4 and chiffre1g 9, the row reads 9 - 4.
                If chiffre2d > chiffre1g Then
                    calculseul_frm.chiffre1.Text = chiffre2d
                    calculseul_frm.chiffre2.Text = chiffre1g
                Else
                    calculseul_frm.chiffre1.Text = chiffre1g
                    calculseul_frm.chiffre2.Text = chiffre2d
                End If
                calculseul_frm.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication gives the same product in either order, so the operand order is
                ' drawn at random instead; Randomize reseeds the generator from the system timer
                ' before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. A 1 keeps the neighbour's number first; a 2 puts this tile's number first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul_frm.chiffre1.Text = chiffre2d
                    calculseul_frm.chiffre2.Text = chiffre1g
                Else
                    calculseul_frm.chiffre1.Text = chiffre1g
                    calculseul_frm.chiffre2.Text = chiffre2d
                End If
                calculseul_frm.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same rule as subtraction and places the larger number
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul_frm.chiffre1.Text = chiffre2d
                    calculseul_frm.chiffre2.Text = chiffre1g
                Else
                    calculseul_frm.chiffre1.Text = chiffre1g
                    calculseul_frm.chiffre2.Text = chiffre2d
                End If
                calculseul_frm.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the second side matched; otherwise it is blanked further
            ' down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul_frm.chiffre3.Text = chiffre3g
                    calculseul_frm.chiffre4.Text = chiffre1d
                    calculseul_frm.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul_frm.chiffre3.Text = chiffre3g
                        calculseul_frm.chiffre4.Text = chiffre1d
                    Else
                        calculseul_frm.chiffre3.Text = chiffre1d
                        calculseul_frm.chiffre4.Text = chiffre3g
                    End If
                    calculseul_frm.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul_frm.chiffre3.Text = chiffre3g
                        calculseul_frm.chiffre4.Text = chiffre1d
                    Else
                        calculseul_frm.chiffre3.Text = chiffre1d
                        calculseul_frm.chiffre4.Text = chiffre3g
                    End If

                    calculseul_frm.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul_frm.chiffre3.Text = chiffre3g
                        calculseul_frm.chiffre4.Text = chiffre1d
                    Else
                        calculseul_frm.chiffre3.Text = chiffre1d
                        calculseul_frm.chiffre4.Text = chiffre3g
                    End If
                    calculseul_frm.signe2.Text = ":"
                End If

            End If

            ' Row 3 likewise depends on the neighbour above found in the third pass.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul_frm.chiffre5.Text = chiffre4b
                    calculseul_frm.chiffre6.Text = chiffre1h
                    calculseul_frm.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul_frm.chiffre5.Text = chiffre4b
                        calculseul_frm.chiffre6.Text = chiffre1h
                    Else
                        calculseul_frm.chiffre5.Text = chiffre1h
                        calculseul_frm.chiffre6.Text = chiffre4b
                    End If
                    calculseul_frm.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul_frm.chiffre5.Text = chiffre4b
                        calculseul_frm.chiffre6.Text = chiffre1h
                    Else
                        calculseul_frm.chiffre5.Text = chiffre1h
                        calculseul_frm.chiffre6.Text = chiffre4b
                    End If
                    calculseul_frm.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul_frm.chiffre5.Text = chiffre4b
                        calculseul_frm.chiffre6.Text = chiffre1h
                    Else
                        calculseul_frm.chiffre5.Text = chiffre1h
                        calculseul_frm.chiffre6.Text = chiffre4b
                    End If
                    calculseul_frm.signe3.Text = ":"
                End If

            End If

            ' A row with no matching side shows "/" in both numbers and in the answer box, which
            ' is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculseul_frm.chiffre3.Text = "/"
                calculseul_frm.chiffre4.Text = "/"
                calculseul_frm.resultat2.Text = "/"
                calculseul_frm.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculseul_frm.chiffre5.Text = "/"
                calculseul_frm.chiffre6.Text = "/"
                calculseul_frm.resultat3.Text = "/"
                calculseul_frm.resultat3.Enabled = False
            End If
            ' With only row 1 in use there is nothing to add up, so the total box is disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseul_frm.total.Text = "/"
                calculseul_frm.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its m labels; for example, nombrechiffre 3 gives "3 x". Rows left blank keep their m
            ' labels as they are.
            If chiffremultiple = 1 Then
                calculseul_frm.m1.Text = nombrechiffre & " " & "x"
                calculseul_frm.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculseul_frm.m3.Text = nombrechiffre & " " & "x"
                    calculseul_frm.m4.Text = nombrechiffre & " " & "x"

                End If
                If trh1 = 1 Then
                    calculseul_frm.m5.Text = nombrechiffre & " " & "x"
                    calculseul_frm.m6.Text = nombrechiffre & " " & "x"
                End If


            End If
        End If


        ' Phase 2, reached only when nothing snapped on the left: look for a placed odd tile to
        ' the right, whose left side (g) would face this tile's right side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10 pixel window, now around the slot 30 pixels left of
                                ' ctrl. Example: ctrl at Left 160, Top 200 and the tile released
                                ' at Left 125, Top 208 gives 125 - 130 = -5 and 8, so the tile
                                ' snaps to Left 130, Top 200.
                                If triangle33_2.Top - ctrl.Top <= 10 And triangle33_2.Top - ctrl.Top >= -10 And triangle33_2.Left - (ctrl.Left - 30) <= 10 And triangle33_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A left side needs colour 3 or 4. Its number, read through
                                    ' chiffreg, is paired with chiffre1d in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_2.Top = ctrl.Top
                                        triangle33_2.Left = ctrl.Left - 30
                                        triangle33_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this phase and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second side for phase 2: a placed odd tile immediately to the left, whose right side
            ' (colour 2 or 4) faces chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_2.Left - 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in phase 1, a clash undoes the snap, re-enables
                                            ' the tile and leaves before any form or count.
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third side: the tile above, checked exactly as in phase 1 and written to the same
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle33_2.Top - 53 = ctrl3.Top And triangle33_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap refusal as in phase 1, applied after phase 2's snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                    triangle33_2.Enabled = True
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    triangle33_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Phase 2 exercise: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h, under the same ordering rules
            ' as phase 1.
            If trg2 = 1 Then
                Dim calculseul_frm2 As New calculseul
                calculseul_frm2.Show()
                If operation = 1 Then
                    calculseul_frm2.chiffre1.Text = chiffre2g
                    calculseul_frm2.chiffre2.Text = chiffre1d
                    calculseul_frm2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul_frm2.chiffre1.Text = chiffre2g
                        calculseul_frm2.chiffre2.Text = chiffre1d
                    Else
                        calculseul_frm2.chiffre1.Text = chiffre1d
                        calculseul_frm2.chiffre2.Text = chiffre2g
                    End If


                    calculseul_frm2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul_frm2.chiffre1.Text = chiffre2g
                        calculseul_frm2.chiffre2.Text = chiffre1d
                    Else
                        calculseul_frm2.chiffre1.Text = chiffre1d
                        calculseul_frm2.chiffre2.Text = chiffre2g
                    End If
                    calculseul_frm2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul_frm2.chiffre1.Text = chiffre2g
                        calculseul_frm2.chiffre2.Text = chiffre1d
                    Else
                        calculseul_frm2.chiffre1.Text = chiffre1d
                        calculseul_frm2.chiffre2.Text = chiffre2g
                    End If
                    calculseul_frm2.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul_frm2.chiffre3.Text = chiffre3d
                        calculseul_frm2.chiffre4.Text = chiffre1g
                        calculseul_frm2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_frm2.chiffre3.Text = chiffre3d
                            calculseul_frm2.chiffre4.Text = chiffre1g
                        Else
                            calculseul_frm2.chiffre3.Text = chiffre1g
                            calculseul_frm2.chiffre4.Text = chiffre3d
                        End If
                        calculseul_frm2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul_frm2.chiffre3.Text = chiffre3d
                            calculseul_frm2.chiffre4.Text = chiffre1g
                        Else
                            calculseul_frm2.chiffre3.Text = chiffre1g
                            calculseul_frm2.chiffre4.Text = chiffre3d
                        End If
                        calculseul_frm2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_frm2.chiffre3.Text = chiffre3d
                            calculseul_frm2.chiffre4.Text = chiffre1g
                        Else
                            calculseul_frm2.chiffre3.Text = chiffre1g
                            calculseul_frm2.chiffre4.Text = chiffre3d
                        End If
                        calculseul_frm2.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul_frm2.chiffre5.Text = chiffre4b
                        calculseul_frm2.chiffre6.Text = chiffre1h
                        calculseul_frm2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul_frm2.chiffre5.Text = chiffre4b
                            calculseul_frm2.chiffre6.Text = chiffre1h
                        Else
                            calculseul_frm2.chiffre5.Text = chiffre1h
                            calculseul_frm2.chiffre6.Text = chiffre4b
                        End If

                        calculseul_frm2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul_frm2.chiffre5.Text = chiffre4b
                            calculseul_frm2.chiffre6.Text = chiffre1h
                        Else
                            calculseul_frm2.chiffre5.Text = chiffre1h
                            calculseul_frm2.chiffre6.Text = chiffre4b
                        End If
                        calculseul_frm2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul_frm2.chiffre5.Text = chiffre4b
                            calculseul_frm2.chiffre6.Text = chiffre1h
                        Else
                            calculseul_frm2.chiffre5.Text = chiffre1h
                            calculseul_frm2.chiffre6.Text = chiffre4b
                        End If
                        calculseul_frm2.signe3.Text = ":"
                    End If

                End If
                If trd2 = 0 Then
                    calculseul_frm2.chiffre3.Text = "/"
                    calculseul_frm2.chiffre4.Text = "/"
                    calculseul_frm2.resultat2.Text = "/"
                    calculseul_frm2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculseul_frm2.chiffre5.Text = "/"
                    calculseul_frm2.chiffre6.Text = "/"
                    calculseul_frm2.resultat3.Text = "/"
                    calculseul_frm2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul_frm2.total.Text = "/"
                    calculseul_frm2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul_frm2.m1.Text = nombrechiffre & " " & "x"
                    calculseul_frm2.m2.Text = nombrechiffre & " " & "x"

                    If trd2 = 1 Then
                        calculseul_frm2.m3.Text = nombrechiffre & " " & "x"
                        calculseul_frm2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calculseul_frm2.m5.Text = nombrechiffre & " " & "x"
                        calculseul_frm2.m6.Text = nombrechiffre & " " & "x"
                    End If


                End If
            End If

        End If
        ' Phase 3, reached only when neither side snap worked: look for a placed odd tile above,
        ' so that this tile ends up under it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window of 10 pixels around the slot 53 pixels under ctrl, at the
                                ' same Left. Example: ctrl at Top 200, Left 100 and the tile
                                ' released at Top 247, Left 104 gives 247 - 200 - 53 = -6 and 4,
                                ' so it snaps to Top 253, Left 100.
                                If triangle33_2.Top - ctrl.Top - 53 <= 10 And triangle33_2.Top - ctrl.Top - 53 >= -10 And triangle33_2.Left - ctrl.Left <= 10 And triangle33_2.Left - ctrl.Left >= -10 Then
                                    ' A bottom side needs colour 1 or 4, and its number, through
                                    ' chiffreb, faces chiffre1h in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle33_2.Top = ctrl.Top + 53
                                        triangle33_2.Left = ctrl.Left
                                        triangle33_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second side for phase 3: a placed odd tile immediately to the left, whose right side
            ' faces chiffre1g. The result reuses chiffre3d from phase 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_2.Left - 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In this phase the third flag, trh3, records the neighbour on the right, not one
            ' above. Its left side (colour 3 or 4) fills chiffre4g and faces chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle33_2.Left + 30 = ctrl3.Left And triangle33_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap refusal again, applied after phase 3's snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                    triangle33_2.Enabled = True
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    triangle33_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Phase 3 exercise: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul_frm3 As New calculseul
                calculseul_frm3.Show()
                If operation = 1 Then
                    calculseul_frm3.chiffre1.Text = chiffre2b
                    calculseul_frm3.chiffre2.Text = chiffre1h
                    calculseul_frm3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul_frm3.chiffre1.Text = chiffre2b
                        calculseul_frm3.chiffre2.Text = chiffre1h
                    Else
                        calculseul_frm3.chiffre1.Text = chiffre1h
                        calculseul_frm3.chiffre2.Text = chiffre2b
                    End If
                    calculseul_frm3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul_frm3.chiffre1.Text = chiffre2b
                        calculseul_frm3.chiffre2.Text = chiffre1h
                    Else
                        calculseul_frm3.chiffre1.Text = chiffre1h
                        calculseul_frm3.chiffre2.Text = chiffre2b
                    End If
                    calculseul_frm3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul_frm3.chiffre1.Text = chiffre2b
                        calculseul_frm3.chiffre2.Text = chiffre1h
                    Else
                        calculseul_frm3.chiffre1.Text = chiffre1h
                        calculseul_frm3.chiffre2.Text = chiffre2b
                    End If
                    calculseul_frm3.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul_frm3.chiffre3.Text = chiffre3d
                        calculseul_frm3.chiffre4.Text = chiffre1g
                        calculseul_frm3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_frm3.chiffre3.Text = chiffre3d
                            calculseul_frm3.chiffre4.Text = chiffre1g
                        Else
                            calculseul_frm3.chiffre3.Text = chiffre1g
                            calculseul_frm3.chiffre4.Text = chiffre3d
                        End If
                        calculseul_frm3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul_frm3.chiffre3.Text = chiffre3d
                            calculseul_frm3.chiffre4.Text = chiffre1g
                        Else
                            calculseul_frm3.chiffre3.Text = chiffre1g
                            calculseul_frm3.chiffre4.Text = chiffre3d
                        End If
                        calculseul_frm3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_frm3.chiffre3.Text = chiffre3d
                            calculseul_frm3.chiffre4.Text = chiffre1g
                        Else
                            calculseul_frm3.chiffre3.Text = chiffre1g
                            calculseul_frm3.chiffre4.Text = chiffre3d
                        End If
                        calculseul_frm3.signe2.Text = ":"
                    End If


                End If
                ' Row 3 here uses the right neighbour's number, so it is set against chiffre1d
                ' rather than chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul_frm3.chiffre5.Text = chiffre4g
                        calculseul_frm3.chiffre6.Text = chiffre1d
                        calculseul_frm3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul_frm3.chiffre5.Text = chiffre4g
                            calculseul_frm3.chiffre6.Text = chiffre1d
                        Else
                            calculseul_frm3.chiffre5.Text = chiffre1d
                            calculseul_frm3.chiffre6.Text = chiffre4g
                        End If
                        calculseul_frm3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul_frm3.chiffre5.Text = chiffre4g
                            calculseul_frm3.chiffre6.Text = chiffre1d
                        Else
                            calculseul_frm3.chiffre5.Text = chiffre1d
                            calculseul_frm3.chiffre6.Text = chiffre4g
                        End If
                        calculseul_frm3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul_frm3.chiffre5.Text = chiffre4g
                            calculseul_frm3.chiffre6.Text = chiffre1d
                        Else
                            calculseul_frm3.chiffre5.Text = chiffre1d
                            calculseul_frm3.chiffre6.Text = chiffre4g
                        End If
                        calculseul_frm3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul_frm3.chiffre3.Text = "/"
                    calculseul_frm3.chiffre4.Text = "/"
                    calculseul_frm3.resultat2.Text = "/"
                    calculseul_frm3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseul_frm3.chiffre5.Text = "/"
                    calculseul_frm3.chiffre6.Text = "/"
                    calculseul_frm3.resultat3.Text = "/"
                    calculseul_frm3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul_frm3.total.Text = "/"
                    calculseul_frm3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul_frm3.m1.Text = nombrechiffre & " " & "x"
                    calculseul_frm3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculseul_frm3.m3.Text = nombrechiffre & " " & "x"
                        calculseul_frm3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculseul_frm3.m5.Text = nombrechiffre & " " & "x"
                        calculseul_frm3.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If
            End If

        End If
        ' No phase snapped, so the tile returns to triangle33_1's position with no form and no
        ' count.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_2.Top = triangle33_1.Top
            triangle33_2.Left = triangle33_1.Left
        End If
        ' Each accepted drop adds one to compteurtriangle and shows the new value in compteur,
        ' however many sides matched.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
