' Handles the release of the draggable tile triangle15_2 on Panel1. A right-click swaps it for
' triangle15_3, while a left-button drop tries to dock it next to a tile already placed. Three
' passes are tried in order: an anchor on the left, then an anchor on the right, then an anchor
' above, and a later pass runs only when the earlier ones found no anchor. Each pass snaps the
' tile into place, checks the couleur of every touching edge through couleur_triangle(), and reads
' edge numbers through chiffrage(). It then rejects the drop if the cell is already taken, and
' otherwise opens a calculseul form with one sum per touching edge. A rejected drop sends the tile
' back to triangle15_1's position, and a kept drop increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Results pass between the helper calls and the steps of this handler only through variables
    ''' that are not declared here: trg*, trd*, trh*, chiffre*, couleur, couleur1, chiffre and
    ''' operation. The order of assignments and calls therefore matters throughout.
    ''' </summary>
    Private Sub triangle15_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_2.MouseUpEvent
        ' A right-click swaps this tile for triangle15_3. The placement checks below do not run for
        ' triangle15_2 afterwards.
        If e.button = 2 Then
            triangle15_2.Visible = False
            triangle15_3.Visible = True
            ' BringToFront raises triangle15_3 above the other Panel1 controls, so a tile lying at
            ' the same spot does not hide it.
            triangle15_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A button value other than 1 or 2 still runs the
        ' placement checks, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are reset on every drop so that a result from an earlier drop cannot leak
        ' into this one. trgN marks an anchor found in pass N, and trdN and trhN mark the optional
        ' second and third neighbours of that same pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'translation de 1mm  3boules
        chiffre1g = 4
        ' These are this tile's own fixed edge numbers. The pairings below show their use:
        ' chiffre1g is matched with a tile on the left, chiffre1d with a tile on the right, and
        ' chiffre1h with the tile 53 px above.
        chiffre1d = 5
        chiffre1h = 4
        'translation de 2mm  3boules
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The loops build the candidate names triangle1_1 to triangle61_5 with odd
                ' suffixes only, 183 names in all. Each name is compared with every control in
                ' Panel1, and the scan does not stop after a match.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        'lorsqu'il s'agit de triangle
                        If ctrl.Enabled = False And triangle15_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Only a disabled control counts as a placed tile, and the anchor is
                            ' looked for only while this tile's Top is above socle1.Top minus
                            ' triangle1_1.Height. With socle1.Top = 500 and a height of 53, for
                            ' example, Top must be below 447. Mid from position 9 skips the eight
                            ' letters of "triangle", so triangle12_5 yields couleur1 =
                            ' "coul12_5d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before this call and couleur is read right after it,
                            ' so the assignment has to come first.
                            couleur_triangle()
                            ' This is a snap window of ±10 px around the cell 30 px to the right
                            ' of the placed tile. Example: a tile at Top 200, Left 120 and a drop
                            ' at Top 205, Left 148 give 205 − 200 = 5 and 148 − 150 = −2. Both are
                            ' inside the window, so the tile docks.
                            If triangle15_2.Top - ctrl.Top <= 10 And triangle15_2.Top - ctrl.Top >= -10 And triangle15_2.Left - (ctrl.Left + 30) <= 10 And triangle15_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts couleur 2 or 4. Across the handler, the d edge
                                ' accepts 2 or 4, the g edge accepts 3 or 4 and the b edge accepts
                                ' 1 or 4, so 4 fits every side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the edge for chiffrage(). The number is then
                                    ' read from chiffred and kept in chiffre2d for row one of the
                                    ' form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the anchor's exact coordinates is what lets the
                                    ' neighbour and occupancy scans below use plain equality
                                    ' instead of a tolerance.
                                    triangle15_2.Top = ctrl.Top
                                    triangle15_2.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, so later scans treat it
                                    ' as a board tile.
                                    triangle15_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong edge rejects the drop. The tile returns to
                                    ' triangle15_1's position and the handler ends before any form
                                    ' opens or the counter changes. Enabled has not been cleared
                                    ' on this path, so it is not restored.
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'translation de 2mm boules en 20boules de droite
        If trg1 = 1 Then
            ' The second scan runs only after an anchor was found. It looks for a placed
            ' odd-suffix tile exactly 30 px to the right on the same row; a missing neighbour is
            ' not an error and just leaves trd1 at 0.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            'lorsqu'il s'agit de triangle
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here because the tile was just snapped. A
                                ' neighbour that is off by even one pixel is ignored rather than
                                ' rejected.
                                If triangle15_2.Left + 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' A hit stores the neighbour's g number in chiffre3g,
                                        ' which row two of the form later pairs with chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so a rejection
                                        ' here must also set Enabled back to True. Otherwise it
                                        ' would stay counted as placed while sitting at
                                        ' triangle15_1's position.
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        triangle15_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            ' The third scan looks for a placed tile exactly 53 px higher in the same column. Its
            ' b edge must be couleur 1 or 4, and a hit fills chiffre4b and sets trh1.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            'lorsqu'il s'agit de triangle
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle15_2.Top - 53 = ctrl3.Top And triangle15_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        triangle15_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This occupancy check runs over the even-suffix names triangle1_2 to triangle61_6. Any
        ' placed one at exactly this position means the cell is taken. triangle15_2 is itself one
        ' of these names, hence the exclusion by Name. The check runs even when trg1 is 0.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        'lorsqu'il s'agit de triangle
                        If ctrl4.Enabled = False Then
                            ' The check runs after the edge scans, so a drop whose edges all match
                            ' is still refused when the cell holds another placed even-suffix
                            ' tile.
                            If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                triangle15_2.Enabled = True
                                triangle15_2.Top = triangle15_1.Top
                                triangle15_2.Left = triangle15_1.Left
                                triangle15_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Reaching this point with trg1 = 1 means every check above passed, so the calculseul form
        ' opens only for accepted drops.
        If trg1 = 1 Then

            ' Each accepted drop opens a new calculseul window. This c names the form only inside
            ' this If block.
            Dim c As New calculseul
            c.Show()


            ' operation chooses the sign: 1 gives '+', 2 gives '-', 3 gives 'x' and 4 gives ':'.
            ' Any other value leaves chiffre1, chiffre2 and signe1 as the form set them. Row one
            ' pairs the anchor's number chiffre2d with this tile's chiffre1g.
            If operation = 1 Then
                c.chiffre1.Text = chiffre2d
                c.chiffre2.Text = chiffre1g
                c.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For '-' the larger number goes first, so chiffre1 is never smaller than
                ' chiffre2. Example: chiffre2d = 3 and chiffre1g = 4 fail the test, and the Else
                ' branch shows 4 - 3. Equal values also go to Else, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int yields 1 or
                ' 2 with about even odds; this chooses the order of the two factors at random.
                ' Randomize() reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the first number
                ' shown for ':' is never the smaller one.
                If chiffre2d > chiffre1g Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = ":"
            End If

            ' Row two is filled only when a right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    c.chiffre3.Text = chiffre3g
                    c.chiffre4.Text = chiffre1d
                    c.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = ":"
                End If
            End If

            ' Row three is filled only when the tile above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    c.chiffre5.Text = chiffre4b
                    c.chiffre6.Text = chiffre1h
                    c.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c.chiffre5.Text = chiffre4b
                        c.chiffre6.Text = chiffre1h
                    Else
                        c.chiffre5.Text = chiffre1h
                        c.chiffre6.Text = chiffre4b
                    End If
                    c.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre5.Text = chiffre4b
                        c.chiffre6.Text = chiffre1h
                    Else
                        c.chiffre5.Text = chiffre1h
                        c.chiffre6.Text = chiffre4b
                    End If
                    c.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c.chiffre5.Text = chiffre4b
                        c.chiffre6.Text = chiffre1h
                    Else
                        c.chiffre5.Text = chiffre1h
                        c.chiffre6.Text = chiffre4b
                    End If
                    c.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows '/' in its numbers, and its answer box is disabled so
            ' it cannot be filled in. These writes come after the row blocks, so they take
            ' precedence over anything set earlier for that row.
            If trd1 = 0 Then
                c.chiffre3.Text = "/"
                c.chiffre4.Text = "/"
                c.resultat2.Text = "/"
                c.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c.chiffre5.Text = "/"
                c.chiffre6.Text = "/"
                c.resultat3.Text = "/"
                c.resultat3.Enabled = False
            End If
            ' total is blanked and disabled only when rows two and three are both absent. If just
            ' one of them is missing, total stays active.
            If trd1 = 0 And trh1 = 0 Then
                c.total.Text = "/"
                c.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each m label of an active row reads nombrechiffre
            ' followed by " x"; for example, nombrechiffre = 3 shows "3 x". Labels m1 and m2 are
            ' always set, because row one always exists here.
            If chiffremultiple = 1 Then
                c.m1.Text = nombrechiffre & " x"
                c.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c.m3.Text = nombrechiffre & " x"
                    c.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c.m5.Text = nombrechiffre & " x"
                    c.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second pass is tried only when no anchor was found on the left. Here the anchor must
        ' sit 30 px to the right of this tile, since the ±10 px window is centred on ctrl.Left −
        ' 30. The anchor's g edge must be couleur 3 or 4.
        If trg1 = 0 Then 'translation de 2mm 2boules  20boules de gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'lorsqu'il s'agit de triangle
                            If ctrl.Enabled = False And triangle15_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Top 200, Left 180 and a drop at Top 196,
                                ' Left 157 give −4 for Top and 157 − 150 = 7 for Left, so the tile
                                ' snaps to Top 200, Left 150.
                                If triangle15_2.Top - ctrl.Top <= 10 And triangle15_2.Top - ctrl.Top >= -10 And triangle15_2.Left - (ctrl.Left - 30) <= 10 And triangle15_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_2.Top = ctrl.Top
                                        triangle15_2.Left = ctrl.Left - 30
                                        triangle15_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This pass's optional left neighbour must sit exactly 30 px further left with a d
            ' edge of couleur 2 or 4. Its number goes to chiffre3d, which row two pairs with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'lorsqu'il s'agit de triangle
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_2.Left - 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check of the tile above works as in the first pass and writes to the same
            ' chiffre4b, paired with chiffre1h in row three.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'lorsqu'il s'agit de triangle
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle15_2.Top - 53 = ctrl3.Top And triangle15_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check as in the first pass runs again, now against the position
            ' this pass snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'lorsqu'il s'agit de triangle
                            If ctrl4.Enabled = False Then
                                If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                    triangle15_2.Enabled = True
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    triangle15_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for this pass puts chiffre2g with chiffre1d in row one, chiffre3d with
            ' chiffre1g in row two, and chiffre4b with chiffre1h in row three. The sign and
            ' ordering rules are the same as in the first pass.
            If trg2 = 1 Then

                Dim c As New calculseul
                c.Show()

                If operation = 1 Then
                    c.chiffre1.Text = chiffre2g
                    c.chiffre2.Text = chiffre1d
                    c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For '-', larger first: chiffre2g = 6 and chiffre1d = 5 show 6 - 5, while
                    ' chiffre2g = 2 shows 5 - 2.
                    If chiffre2g > chiffre1d Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = ":"
                End If
                '''''''triangle 2

                If trd2 = 1 Then
                    If operation = 1 Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = ":"
                    End If
                End If
                ''''''triangle3
                If trh2 = 1 Then
                    If operation = 1 Then
                        c.chiffre5.Text = chiffre4b
                        c.chiffre6.Text = chiffre1h
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c.chiffre5.Text = chiffre4b
                            c.chiffre6.Text = chiffre1h
                        Else
                            c.chiffre5.Text = chiffre1h
                            c.chiffre6.Text = chiffre4b
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4b
                            c.chiffre6.Text = chiffre1h
                        Else
                            c.chiffre5.Text = chiffre1h
                            c.chiffre6.Text = chiffre4b
                        End If
                        c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            c.chiffre5.Text = chiffre4b
                            c.chiffre6.Text = chiffre1h
                        Else
                            c.chiffre5.Text = chiffre1h
                            c.chiffre6.Text = chiffre4b
                        End If
                        c.signe3.Text = ":"
                    End If
                End If
                ' Only this pass's own trd2 and trh2 decide which rows are blanked. trd1 and trh1
                ' are still 0 here, because the first pass found no anchor.
                If trd2 = 0 Then
                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' The third pass is tried only when neither side pass found an anchor. The anchor is the
        ' tile about 53 px above in the same column, and its b edge must be couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then 'translation de 3mm 
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'lorsqu'il s'agit de triangle
                            If ctrl.Enabled = False And triangle15_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a placed tile at Top 147, Left 300 and a drop at Top
                                ' 206, Left 295 give 206 − 147 − 53 = 6 and 295 − 300 = −5, both
                                ' within 10, so the tile snaps to Top 200, Left 300.
                                If triangle15_2.Top - ctrl.Top - 53 <= 10 And triangle15_2.Top - ctrl.Top - 53 >= -10 And triangle15_2.Left - ctrl.Left <= 10 And triangle15_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile is placed exactly 53 px below the anchor, the
                                        ' same vertical step that the other passes test with
                                        ' equality when they look for a tile above.
                                        triangle15_2.Top = ctrl.Top + 53
                                        triangle15_2.Left = ctrl.Left
                                        triangle15_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this pass both side neighbours are optional. A left one with a d edge of couleur
            ' 2 or 4 sets trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'lorsqu'il s'agit de triangle
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_2.Left - 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A right one with a g edge of couleur 3 or 4 sets trh3 and chiffre4g. In this pass,
            ' therefore, row three of the form holds the right-hand pair and not the tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'lorsqu'il s'agit de triangle
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle15_2.Left + 30 = ctrl3.Left And triangle15_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check runs once more for the position snapped in this pass. Any hit
            ' re-enables the tile and sends it back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'lorsqu'il s'agit de triangle
                            If ctrl4.Enabled = False Then
                                If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                    triangle15_2.Enabled = True
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    triangle15_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here row one pairs the number of the tile above, chiffre2b, with chiffre1h.
            If trg3 = 1 Then

                Dim c As New calculseul
                c.Show()


                ' For '+', the number of the tile above is always written first. For 'x', the
                ' order comes from mul as in the other rows.
                If operation = 1 Then
                    c.chiffre1.Text = chiffre2b
                    c.chiffre2.Text = chiffre1h
                    c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If
                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If
                    c.signe1.Text = ":"
                End If
                '''''''triangle 2

                If trd3 = 1 Then
                    ' Row two pairs the left neighbour's chiffre3d with chiffre1g, as in the
                    ' second pass.
                    If operation = 1 Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = ":"
                    End If
                End If
                ''''''triangle3
                If trh3 = 1 Then
                    ' Row three pairs the right neighbour's chiffre4g with chiffre1d. '-' and ':'
                    ' keep the larger number first.
                    If operation = 1 Then
                        c.chiffre5.Text = chiffre4g
                        c.chiffre6.Text = chiffre1d
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If
                        c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If
                        c.signe3.Text = ":"
                    End If
                End If

                ' The blanking rules are the same as in the other passes, driven by trd3 and trh3.
                If trd3 = 0 Then
                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor in any pass means the drop was not beside or below a placed tile. The tile
        ' returns to triangle15_1's position; Enabled was never cleared on this path, so nothing
        ' else needs restoring.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_2.Top = triangle15_1.Top
            triangle15_2.Left = triangle15_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Only drops that survived every check get here, because each rejection exits earlier.
            ' compteurtriangle counts these kept placements and compteur shows the new total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
