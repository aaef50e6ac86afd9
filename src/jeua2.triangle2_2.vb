' Handles the release of the draggable tile triangle2_2 on Panel1. It tries to snap the tile next
' to a disabled (already placed) tile with an odd second index: first to the right of one, then to
' the left of one, then below one. Each later attempt runs only when the earlier ones set neither
' trg1 nor trg2. Once snapped, the tile's other touching sides are checked by colour code, and a
' calculseul window is opened with one operand row per matching side. Form-level fields carry the
' state: couleur1 and chiffre are set before couleur_triangle and chiffrage are called, and
' couleur, chiffred, chiffreg and chiffreb are read straight after. A rejected colour or an
' occupied spot sends the tile back to triangle2_1's position and ends the handler.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs once per mouse release on the tile. A right release (button 2) and a left release
    ''' (button 1) are treated apart, and any other button value runs the placement logic without
    ''' clearing _MouseDown.
    ''' </summary>
    Private Sub triangle2_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_2.MouseUpEvent
        ' At most one of these windows is created per release, because the three placement
        ' branches exclude each other through trg1 and trg2.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul

        ' A right release swaps this tile for triangle2_3. The placement checks below do not run for
        ' triangle2_2 after a right release.
        If e.button = 2 Then
            triangle2_2.Visible = False
            triangle2_3.Visible = True
            triangle2_3.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag by clearing _MouseDown, which is declared outside this
        ' handler; the placement checks below then run as for any non-right release.
        If e.button = 1 Then
            _MouseDown = False
        End If


        ' The nine flags are form fields, not locals, so they are zeroed on every release. Without
        ' this, a flag left at 1 by an earlier drop could open a window or bump the counter for a
        ' tile that did not snap. trg1/2/3 say which placement snapped; trd and trh say which
        ' extra sides matched for it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this tile's sides. The code below pairs chiffre1g with the number shown
        ' by a tile on its left, chiffre1d with a tile on its right and chiffre1h with a tile
        ' above it.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1h = 8

        '------ ENPLACEMENT VERS LA GAUCHE DES CHIFFRE DES TRIANGLES --------------

        For a = 1 To 61
            ' Builds the names triangle1_1, triangle1_3, triangle1_5 … triangle61_5, so only odd
            ' second indices are anchors, and looks each one up in Panel1; a name with no control
            ' matches nothing.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles (Enabled = False) count as anchors. The drop also
                        ' counts only when the tile's Top is above socle1.Top minus the height of
                        ' triangle1_1; a lower drop is not snapped here.
                        If ctrl.Enabled = False And triangle2_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the index part, so triangle12_3 gives couleur1 = "coul12_3d", the
                            ' key for that anchor's d side. A length of 12 is longer than any such
                            ' suffix, so the whole rest of the name is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call and tested for the side named
                            ' by couleur1.
                            Call couleur_triangle()
                            ' Snap window: the tile's top-left must be within 10 pixels each way
                            ' of the spot 30 pixels right of ctrl. Example: ctrl at Left 100, Top
                            ' 200 and a drop at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200
                            ' = -5. Both are inside, so the tile snaps to Left 130, Top 200.
                            If triangle2_2.Top - ctrl.Top <= 10 And triangle2_2.Top - ctrl.Top >= -10 And triangle2_2.Left - (ctrl.Left + 30) <= 10 And triangle2_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 accept a facing d side; any other code rejects the
                                ' drop on this anchor.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the same side key, and its d-side
                                    ' output chiffred is kept as chiffre2d. That value is the
                                    ' first-row operand paired with chiffre1g.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is aligned exactly on the anchor's grid spot, which
                                    ' the exact-equality neighbour tests that follow rely on.
                                    ' Setting Enabled to False makes it count as placed in every
                                    ' scan of this handler.
                                    triangle2_2.Top = ctrl.Top
                                    triangle2_2.Left = ctrl.Left + 30
                                    triangle2_2.Enabled = False
                                    ' trg1 = 1 selects the first calculation branch and stops the
                                    ' right-side and below placement attempts from running.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the tile to triangle2_1's position
                                    ' and leaves the handler, so no window opens and the counter
                                    ' is unchanged.
                                    triangle2_2.Top = triangle2_1.Top
                                    triangle2_2.Left = triangle2_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'CALCUL HAUT
        If trg1 = 1 Then
            ' With the tile now right of an anchor, this scan looks for a placed odd-index tile
            ' exactly 30 pixels further right on the same row; that tile's g side faces this tile.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g-side key of each candidate is built the same way as
                                ' before, e.g. triangle5_1 gives "coul5_1g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality works because the tile was snapped a step
                                ' earlier. Example: the tile at Left 130, Top 200 matches only a
                                ' neighbour at Left 160, Top 200.
                                If triangle2_2.Left + 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 accept the g side. Any other code undoes the
                                    ' placement and re-enables the tile so it can be dragged
                                    ' again.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffreg for this key becomes chiffre3g, the second-row
                                        ' operand paired with chiffre1d; trd1 enables that row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle2_2.Top = triangle2_1.Top
                                        triangle2_2.Left = triangle2_1.Left
                                        triangle2_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'CALCUL GAUCHE
        If trg1 = 1 Then
            ' Despite the heading above, this scan checks the tile above: a placed odd-index tile
            ' whose Top is exactly 53 pixels higher at the same Left.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The b-side key of the candidate is the one whose colour is
                                ' checked here, e.g. "coul7_3b" for triangle7_3.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: the tile at Left 130, Top 200 matches only a tile at
                                ' Left 130, Top 147.
                                If triangle2_2.Top - 53 = ctrl3.Top And triangle2_2.Left = ctrl3.Left Then
                                    ' Codes 3 and 4 accept the b side. Any other code sends the
                                    ' tile back, re-enabled, and stops before a window is built.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffreb becomes chiffre4b, the third-row operand paired
                                        ' with chiffre1h; trh1 enables that row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle2_2.Top = triangle2_1.Top
                                        triangle2_2.Left = triangle2_1.Left
                                        triangle2_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '------ MISE EN PLACE DU RESULTAT COTé GAUCHE --------------

        For h = 1 To 61
            ' Overlap guard: scans names with even second indices (_2, _4, _6), the group
            ' triangle2_2 belongs to, for a placed tile at exactly the same Top and Left. The Not
            ' test skips triangle2_2 itself, which is disabled after a snap. This scan runs
            ' whether or not the tile snapped.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A match means the spot is taken, so the tile is re-enabled and sent
                            ' back to triangle2_1's position before any window is created.
                            If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_2" Then
                                triangle2_2.Enabled = True
                                triangle2_2.Top = triangle2_1.Top
                                triangle2_2.Left = triangle2_1.Left
                                triangle2_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        '------ MISE EN PLACE DU RESULTAT COTé HAUT --------------
        If trg1 = 1 Then
            ' The window is shown first and its labels are filled afterwards. Each row's two
            ' numbers and its sign depend on operation.
            calculseul1 = New calculseul
            calculseul1.Show()
            ' operation 1 shows the left anchor's number first and this tile's number second, with
            ' a plus sign.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d = 3 and chiffre1g = 5,
                ' the row reads 5 - 3. Equal values take the Else branch, which shows the same
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the timer. Rnd returns at least 0 and less than 1, so
                ' Int(2 * Rnd() + 1) is 1 or 2, and the order of the two factors is picked at
                ' random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction and is shown with a
                ' colon.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row is filled only when the right neighbour matched. It pairs chiffre3g
            ' with chiffre1d and follows the same per-operation ordering as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each product row draws its own random order, so two rows of one window can
                    ' show their factors in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If

            End If

            ' The third row is filled only when the tile above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre4b = 2 and chiffre1h = 8 show 8 - 2, because the larger
                    ' value leads.
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operands and in its result box,
            ' and that result box is disabled.
            If trd1 = 0 Then

                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            ' The same blanking applies to the third row when nothing matched above.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving the first
            ' row alone in the window.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, labels m1 and m2 get nombrechiffre followed by " x".
            ' m3/m4 are set only with trd1, and m5/m6 only with trh1, so blanked rows get no
            ' prefix.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '------ ENPLACEMENT VERS LA DROITE LES CHIFFRE DES TRIANGLES --------------
        If trg1 = 0 Then
            ' Second placement, tried only when the first did not snap. The tile is to sit 30
            ' pixels left of a placed odd-index tile whose g side faces it.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same placed-tile and drop-height rules as the first placement
                            ' apply.
                            If ctrl.Enabled = False And triangle2_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The target is ctrl.Left - 30. Example: ctrl at Left 100, Top 200
                                ' and a drop at Left 62, Top 208 give 62 - 70 = -8 and 208 - 200 =
                                ' 8, so the tile snaps to Left 70, Top 200.
                                If triangle2_2.Top - ctrl.Top <= 10 And triangle2_2.Top - ctrl.Top >= -10 And triangle2_2.Left - (ctrl.Left - 30) <= 10 And triangle2_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 2 and 4 accept the g side facing this tile; any other
                                    ' code rejects the drop.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffreg becomes chiffre2g, the first-row operand paired
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle2_2.Top = ctrl.Top
                                        triangle2_2.Left = ctrl.Left - 30
                                        triangle2_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle2_2.Top = triangle2_1.Top
                                        triangle2_2.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '------CALCUL DROITE --------------

            If trg2 = 1 Then
                ' Looks for a placed tile exactly 30 pixels left of the snapped tile. Its d side
                ' faces this tile and, if accepted, gives chiffre3d, paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' Example: the tile snapped at Left 70, Top 200 matches only a
                                    ' neighbour at Left 40, Top 200.
                                    If triangle2_2.Left - 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top Then
                                        ' Codes 1 and 4 accept the d side; any other code returns
                                        ' the tile re-enabled and ends the handler.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle2_2.Top = triangle2_1.Top
                                            triangle2_2.Left = triangle2_1.Left
                                            triangle2_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '------ MISE EN PLACE DU RESULTAT COTé DROIT --------------
            If trg2 = 1 Then
                ' This is the same above-neighbour test as in the first placement. It writes the
                ' shared chiffre4b and sets trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    ' Example: the tile at Left 70, Top 200 matches only a tile at
                                    ' Left 70, Top 147.
                                    If triangle2_2.Top - 53 = ctrl3.Top And triangle2_2.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle2_2.Top = triangle2_1.Top
                                            triangle2_2.Left = triangle2_1.Left
                                            triangle2_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '------ MISE EN PLACE DU RESULTAT COTé haut --------------

            For h = 1 To 61
                ' This overlap guard is the same as the one after the first placement, and it also
                ' runs when trg2 stayed 0.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_2" Then
                                    triangle2_2.Enabled = True
                                    triangle2_2.Top = triangle2_1.Top
                                    triangle2_2.Left = triangle2_1.Left
                                    triangle2_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the second placement: row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 1 and chiffre1d = 2 take the Else branch and show 2 -
                    ' 1.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' As in the first window, the order of the two factors is picked at random for
                    ' each row.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' Row two is filled only when the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If

                End If

                ' Row three is filled only when the tile above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and their result boxes disabled, exactly as in
                ' the first window.
                If trd2 = 0 Then

                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                ' The total is disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule as in the first window, limited to
                ' the rows that matched.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, run only when neither side placement snapped. The tile is to sit 53
            ' pixels below a placed odd-index tile, sharing its Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b side is the one facing down toward this tile, so
                                ' its b key is checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: ctrl at Top 100, Left 40 and a drop at Top 160, Left 45
                                ' give 160 - 100 - 53 = 7 and 45 - 40 = 5, both inside 10, so the
                                ' tile snaps to Top 153, Left 40.
                                If triangle2_2.Top - ctrl.Top - 53 <= 10 And triangle2_2.Top - ctrl.Top - 53 >= -10 And triangle2_2.Left - ctrl.Left <= 10 And triangle2_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffreb becomes chiffre2b, the first-row operand paired
                                        ' with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle2_2.Top = ctrl.Top + 53
                                        triangle2_2.Left = ctrl.Left
                                        triangle2_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_2.Top = triangle2_1.Top
                                        triangle2_2.Left = triangle2_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next


            '------CALCUL CENTRE --------------
            If trg3 = 1 Then
                ' Looks for a placed tile exactly 30 pixels left on the same row. Its d side gives
                ' chiffre3d, paired with chiffre1g, and sets trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' Example: the tile at Left 40, Top 153 matches only a
                                    ' neighbour at Left 10, Top 153.
                                    If triangle2_2.Left - 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle2_2.Top = triangle2_1.Top
                                            triangle2_2.Left = triangle2_1.Left
                                            triangle2_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next

                Next
            End If


            '------CALCUL GAUCHE --------------

            If trg3 = 1 Then
                ' Despite the heading, this scan checks the right neighbour: a placed tile exactly
                ' 30 pixels right whose g side gives chiffre4g, paired with chiffre1d, and sets
                ' trh3.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' Example: the tile at Left 40, Top 153 matches only a
                                    ' neighbour at Left 70, Top 153.
                                    If triangle2_2.Left + 30 = ctrl3.Left And triangle2_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle2_2.Top = triangle2_1.Top
                                            triangle2_2.Left = triangle2_1.Left
                                            triangle2_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            '------ MISE EN PLACE DES RESULTAT CENTRE --------------

            For h = 1 To 61
                ' The overlap guard runs once more for this placement, with the same
                ' reset-and-exit on a match.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_2" Then
                                    triangle2_2.Enabled = True
                                    triangle2_2.Top = triangle2_1.Top
                                    triangle2_2.Left = triangle2_1.Left
                                    triangle2_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the third placement: row one pairs chiffre2b with chiffre1h, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2b = 9 and chiffre1h = 8 show 9 - 8, because the first
                    ' operand is already larger.
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' As in the other windows, each product row gets its own random operand order.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' Row two is filled only when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If

                End If

                ' Row three here comes from the right neighbour, not from a tile above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If

                End If
                ' Missing rows are blanked with "/" and their result boxes disabled, exactly as in
                ' the other windows.
                If trd3 = 0 Then

                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                ' The total is disabled only when neither extra row matched.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The multiplier prefixes are applied only to the rows that matched.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' No placement snapped, so the tile goes back to triangle2_1's position. Enabled is not
        ' touched here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_2.Top = triangle2_1.Top
            triangle2_2.Left = triangle2_1.Left
        End If
        ' Counts one tile per successful snap and shows the running total in compteur. Rejected,
        ' occupied or unsnapped drops all leave before this point or skip it, so they never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
