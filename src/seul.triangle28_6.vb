' Handles the release of one draggable triangle tile on a board panel. It tries to lock the tile
' against tiles already placed, then opens an arithmetic exercise built from the numbers on the
' sides that touch. Three anchorings are tried in a fixed order: against a placed tile on its
' left, then one on its right, then one above it. Each later attempt runs only when the earlier
' ones found no anchor, and a colour clash ends the handler at once. After an anchoring,
' exact-position searches look for up to two more neighbours, and an overlap pass undoes a drop
' onto an occupied spot. Class-level fields hold the link flags, side numbers, operation, display
' options and move counter, and the helpers couleur_triangle and chiffrage are called with
' couleur1 or chiffre set just before and their output fields read right after.
Partial Public Class seul
    Inherits System.Windows.Forms.Form
    
    Private Sub triangle28_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_6.MouseUpEvent
        ' Button 2 (right) swaps the visible tile for triangle28_1. The rest of the handler does not
        ' run afterwards.
        If e.button = 2 Then
            triangle28_6.Visible = False
            triangle28_1.Visible = True
            triangle28_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag, but any button other than 2 still runs the whole
        ' snapping logic below.
        If e.button = 1 Then _mouseDown = False
        ' All nine link flags are reset on every release, so nothing from an earlier drop carries
        ' into this one. trgN records that anchoring mode N succeeded, and trdN and trhN record
        ' the two extra neighbours found in that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's three sides. In every calculation below,
        ' chiffre1g is paired with a neighbour's d-side number, chiffre1d with a neighbour's
        ' g-side number, and chiffre1h with a neighbour's b-side number.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1h = 1
        'gauche bas
        For a = 1 To 61
            ' Only the odd indices 1, 3 and 5 are built, for N from 1 to 61, which gives 183
            ' names. For each name the whole Panel1 control collection is scanned. This tile's own
            ' name ends in 6, so it can never be its own anchor here.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' A control counts as a placed tile only while it is disabled. The height
                        ' test rejects drops too close to the base. For example, with socle1.Top
                        ' at 400 and a tile height of 50, this tile's Top must be below 350.
                        If (ctrl.enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.height) Then
                            ' Mid from character 9 drops the eight-letter prefix, so for
                            ' triangle12_3 the key becomes coul12_3d. The trailing letter selects
                            ' the anchor's d side, and couleur is read as soon as couleur_triangle
                            ' has run with that key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a loose ±10 px test against the spot 30 px to the right of
                            ' the anchor. Example: an anchor at Top 100, Left 200 and a drop at
                            ' Top 106, Left 235 give differences of 6 and 5, so the tile snaps to
                            ' Top 100, Left 230.
                            If triangle28_6.Top - ctrl.top <= 10 And triangle28_6.Top - ctrl.top >= -10 And triangle28_6.Left - (ctrl.left + 30) <= 10 And triangle28_6.Left - (ctrl.left + 30) >= -10 Then
                                ' Each side letter accepts its own colour value (g 1, d 2, b 3)
                                ' and also 4. Any other value sends the tile back and leaves the
                                ' handler, so modes 2 and 3 are never tried after a clash here.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage gets the same key, and its chiffred output is
                                    ' copied into chiffre2d before any later chiffrage call can
                                    ' overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle28_6.Top = ctrl.top
                                    triangle28_6.Left = ctrl.left + 30 'triangle horizontal
                                    ' Disabling the tile marks it as placed, because the disabled
                                    ' test used in these searches is what makes a control an
                                    ' anchor. The scan does not stop here, so a later control in
                                    ' range is still examined.
                                    triangle28_6.Enabled = False

                                    trg1 = 1
                                Else
                                    ' On a colour clash the tile returns to the position of
                                    ' triangle28_1, the tile that a right click shows in its
                                    ' place.
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Extra neighbours are searched only once mode 1 has anchored. From here on the tests use
        ' exact equality, because the tile now sits on snapped coordinates.
        If trg1 = 1 Then
            'haut droit
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 px to the right at the same
                                ' Top. Its g number, stored in chiffre3g, becomes the second
                                ' exercise row together with chiffre1d.
                                If triangle28_6.Left + 30 = ctrl2.left And triangle28_6.Top = ctrl2.top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with an extra neighbour undoes the snap: the
                                        ' tile goes back, is enabled again so it no longer counts
                                        ' as placed, and no exercise window opens.
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        triangle28_6.Enabled = True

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
            'droite bas
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The neighbour must sit exactly 53 px higher in the same column.
                                ' Its b side must carry 3 or 4, and its number in chiffre4b is
                                ' later paired with chiffre1h.
                                If triangle28_6.Top - 53 = ctrl3.top And triangle28_6.Left = ctrl3.left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        triangle28_6.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'haut gauche
        For h = 1 To 61
            ' Overlap guard: a disabled even-index tile at exactly this Top and Left means the
            ' spot is taken, so the drop is undone. The name test skips this tile, which has index
            ' 6 and may have just been disabled itself. The guard runs even when mode 1 found no
            ' anchor.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            If triangle28_6.Top = ctrl4.top And triangle28_6.Left = ctrl4.left And ctrl4.name <> "triangle28_6" Then
                                triangle28_6.Enabled = True
                                triangle28_6.Top = triangle28_1.Top
                                triangle28_6.Left = triangle28_1.Left
                                triangle28_6.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'CALCUL D'1 TRIANGLE 
        'calcul horizontal
        If trg1 = 1 Then
            ' A new exercise window is created for each successful anchoring. Timer2 is started
            ' and valide is set to 1 before the window's fields are filled.
            Dim form As New calculseul
            form.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the exercise, as the sign written to signe1 shows: 1 is addition, 2
            ' subtraction, 3 multiplication and 4 division. For 2 and 4 the operand that compares
            ' greater goes first, so a neighbour 3 and own 7 give 7 - 3 or 7 : 3.
            If operation = 1 Then
                form.chiffre1.Text = chiffre2d
                form.chiffre2.Text = chiffre1g
                form.signe1.Text = "+"
            ElseIf operation = 2 Then
                If (chiffre2d > chiffre1g) Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd + 1)
                ' is 1 or 2; for example, Rnd 0.7 gives Int(2.4) = 2, which swaps the operands.
                ' The order of the two factors is therefore random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "x"
            ElseIf operation = 4 Then
                If (chiffre2d > chiffre1g) Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = ":"
            End If

            'calcul vertical 1er calcul droite
            If trd1 = 1 Then

                ' Second row: the right neighbour's g number against this tile's d number, under
                ' the same ordering rules as row 1.
                If operation = 1 Then
                    form.chiffre3.Text = chiffre3g
                    form.chiffre4.Text = chiffre1d
                    form.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre3g > chiffre1d) Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre3g > chiffre1d) Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = ":"
                End If
            End If
            'calcul vertical 2eme calcul gauche
            If trh1 = 1 Then

                ' Third row: the upper neighbour's b number against this tile's h number.
                If operation = 1 Then
                    form.chiffre5.Text = chiffre4b
                    form.chiffre6.Text = chiffre1h
                    form.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre4b > chiffre1h) Then
                        form.chiffre5.Text = chiffre4b
                        form.chiffre6.Text = chiffre1h
                    Else
                        form.chiffre5.Text = chiffre1h
                        form.chiffre6.Text = chiffre4b
                    End If
                    form.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form.chiffre5.Text = chiffre4b
                        form.chiffre6.Text = chiffre1h
                    Else
                        form.chiffre5.Text = chiffre1h
                        form.chiffre6.Text = chiffre4b
                    End If
                    form.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre4b > chiffre1h) Then
                        form.chiffre5.Text = chiffre4b
                        form.chiffre6.Text = chiffre1h
                    Else
                        form.chiffre5.Text = chiffre1h
                        form.chiffre6.Text = chiffre4b
                    End If
                    form.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its operands and answer, and its answer box is
            ' disabled.
            If trd1 = 0 Then
                form.chiffre3.Text = "/"
                form.chiffre4.Text = "/"
                form.resultat2.Text = "/"
                form.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form.chiffre5.Text = "/"
                form.chiffre6.Text = "/"
                form.resultat3.Text = "/"
                form.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are empty, so a single-row exercise
            ' has no total to fill in.
            If trd1 = 0 And trh1 = 0 Then
                form.total.Text = "/"
                form.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". m1 and m2 are always set, and the other pairs only for rows that
            ' exist.
            If chiffremultiple = 1 Then
                form.m1.Text = nombrechiffre & " x"
                form.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    form.m3.Text = nombrechiffre & " x"

                    form.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form.m5.Text = nombrechiffre & " x"
                    form.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Mode 2 runs only when mode 1 found nothing. Here the anchor lies to the right: the drop
        ' spot is about 30 px left of it, within ±10 px, and it is matched on the anchor's g side.
        If trg1 = 0 Then
            'gauche bas
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If (ctrl.enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 and a drop at Top 95,
                                ' Left 176 give differences of -5 and 6, so the tile snaps to Top
                                ' 100, Left 170.
                                If triangle28_6.Top - ctrl.top <= 10 And triangle28_6.Top - ctrl.top >= -10 And triangle28_6.Left - (ctrl.left - 30) <= 10 And triangle28_6.Left - (ctrl.left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number goes to chiffre2g and is later
                                        ' paired with chiffre1d in row 1.
                                        chiffre2g = chiffreg
                                        triangle28_6.Top = ctrl.top
                                        triangle28_6.Left = ctrl.left - 30 'triangle horizontal
                                        triangle28_6.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in mode 1, a colour clash here ends the handler
                                        ' before mode 3 can be tried.
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                'haut droit
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A second horizontal neighbour must sit exactly 30 px further
                                    ' left on its d side. chiffre3d then pairs with chiffre1g, so
                                    ' both horizontal links keep the same side pairing as in mode
                                    ' 1.
                                    If triangle28_6.Left - 30 = ctrl2.left And triangle28_6.Top = ctrl2.top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left
                                            triangle28_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                'droite bas
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The upward neighbour rule is the same as in mode 1: exactly
                                    ' 53 px higher, b side 3 or 4, giving chiffre4b.
                                    If triangle28_6.Top - 53 = ctrl3.top And triangle28_6.Left = ctrl3.left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left
                                            triangle28_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'haut gauche
            For h = 1 To 61
                ' This is the same overlap guard, now checking the mode 2 snapped position before
                ' any window opens.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle28_6.Top = ctrl4.top And triangle28_6.Left = ctrl4.left And ctrl4.name <> "triangle28_6" Then
                                    triangle28_6.Enabled = True
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    triangle28_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'calcul
            If trg2 = 1 Then
                Dim form As New calculseul
                form.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Row 1 in mode 2 is the right anchor's g number against chiffre1d; the ordering
                ' and random swap follow the same rules as mode 1.
                If operation = 1 Then
                    form.chiffre1.Text = chiffre2g
                    form.chiffre2.Text = chiffre1d
                    form.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre2g > chiffre1d) Then
                        form.chiffre1.Text = chiffre2g
                        form.chiffre2.Text = chiffre1d
                    Else
                        form.chiffre1.Text = chiffre1d
                        form.chiffre2.Text = chiffre2g
                    End If
                    form.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form.chiffre1.Text = chiffre2g
                        form.chiffre2.Text = chiffre1d
                    Else
                        form.chiffre1.Text = chiffre1d
                        form.chiffre2.Text = chiffre2g
                    End If
                    form.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2g > chiffre1d) Then
                        form.chiffre1.Text = chiffre2g
                        form.chiffre2.Text = chiffre1d
                    Else
                        form.chiffre1.Text = chiffre1d
                        form.chiffre2.Text = chiffre2g
                    End If
                    form.signe1.Text = ":"
                End If

                ' Row 2 uses the left neighbour's d number against chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        form.chiffre3.Text = chiffre3d
                        form.chiffre4.Text = chiffre1g
                        form.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            form.chiffre3.Text = chiffre3d
                            form.chiffre4.Text = chiffre1g
                        Else
                            form.chiffre3.Text = chiffre1g
                            form.chiffre4.Text = chiffre3d
                        End If
                        form.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form.chiffre3.Text = chiffre3d
                            form.chiffre4.Text = chiffre1g
                        Else
                            form.chiffre3.Text = chiffre1g
                            form.chiffre4.Text = chiffre3d
                        End If
                        form.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            form.chiffre3.Text = chiffre3d
                            form.chiffre4.Text = chiffre1g
                        Else
                            form.chiffre3.Text = chiffre1g
                            form.chiffre4.Text = chiffre3d
                        End If
                        form.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the upper neighbour's b number against chiffre1h, exactly as in mode
                ' 1.
                If trh2 = 1 Then


                    If operation = 1 Then
                        form.chiffre5.Text = chiffre4b
                        form.chiffre6.Text = chiffre1h
                        form.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4b > chiffre1h) Then
                            form.chiffre5.Text = chiffre4b
                            form.chiffre6.Text = chiffre1h
                        Else
                            form.chiffre5.Text = chiffre1h
                            form.chiffre6.Text = chiffre4b
                        End If
                        form.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form.chiffre5.Text = chiffre4b
                            form.chiffre6.Text = chiffre1h
                        Else
                            form.chiffre5.Text = chiffre1h
                            form.chiffre6.Text = chiffre4b
                        End If
                        form.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre4b > chiffre1h) Then
                            form.chiffre5.Text = chiffre4b
                            form.chiffre6.Text = chiffre1h
                        Else
                            form.chiffre5.Text = chiffre1h
                            form.chiffre6.Text = chiffre4b
                        End If
                        form.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are blanked and disabled here as they are in mode 1.
                If trd2 = 0 Then
                    form.chiffre3.Text = "/"
                    form.chiffre4.Text = "/"
                    form.resultat2.Text = "/"
                    form.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form.chiffre5.Text = "/"
                    form.chiffre6.Text = "/"
                    form.resultat3.Text = "/"
                    form.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form.total.Text = "/"
                    form.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    form.m1.Text = nombrechiffre & " x"
                    form.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        form.m3.Text = nombrechiffre & " x"

                        form.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form.m5.Text = nombrechiffre & " x"
                        form.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 runs only when neither horizontal anchoring worked. The anchor lies above, and
        ' the drop spot is about 53 px below its Top in the same column.
        If trg1 = 0 And trg2 = 0 Then
            'haut
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If (ctrl.enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 and a drop at Top 160,
                                ' Left 195 give 160 - 100 - 53 = 7 and -5, so the tile snaps to
                                ' Top 153, Left 200.
                                If triangle28_6.Top - ctrl.top - 53 <= 10 And triangle28_6.Top - ctrl.top - 53 >= -10 And triangle28_6.Left - ctrl.left <= 10 And triangle28_6.Left - ctrl.left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor's b number goes to chiffre2b and becomes row
                                        ' 1 together with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle28_6.Top = ctrl.top + 53
                                        triangle28_6.Left = ctrl.left
                                        triangle28_6.Enabled = False

                                        trg3 = 1
                                    Else
                                        ' As in the other modes, a colour clash returns the tile
                                        ' to triangle28_1's position and stops the handler.
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                'droit haut
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the tile hanging below its anchor, both side neighbours
                                    ' are looked for. Exactly 30 px left on a d side gives
                                    ' chiffre3d, which pairs with chiffre1g.
                                    If triangle28_6.Left - 30 = ctrl2.left And triangle28_6.Top = ctrl2.top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left
                                            triangle28_6.Enabled = True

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
                'gauche haut
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exactly 30 px right on a g side gives chiffre4g, which pairs
                                    ' with chiffre1d. In this mode row 3 is therefore horizontal,
                                    ' unlike modes 1 and 2 where row 3 is the vertical pair.
                                    If triangle28_6.Left + 30 = ctrl3.left And triangle28_6.Top = ctrl3.top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left
                                            triangle28_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'haut gauche
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                ' This overlap check on the mode 3 position works like the earlier
                                ' ones.
                                If triangle28_6.Top = ctrl4.top And triangle28_6.Left = ctrl4.left And ctrl4.name <> "triangle28_6" Then
                                    triangle28_6.Enabled = True
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    triangle28_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'calcul
            If trg3 = 1 Then
                Dim form As New calculseul
                form.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Row 1 in mode 3 is the upper anchor's b number against chiffre1h.
                If operation = 1 Then
                    form.chiffre1.Text = chiffre2b
                    form.chiffre2.Text = chiffre1h
                    form.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre2b > chiffre1h) Then
                        form.chiffre1.Text = chiffre2b
                        form.chiffre2.Text = chiffre1h
                    Else
                        form.chiffre1.Text = chiffre1h
                        form.chiffre2.Text = chiffre2b
                    End If
                    form.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form.chiffre1.Text = chiffre2b
                        form.chiffre2.Text = chiffre1h
                    Else
                        form.chiffre1.Text = chiffre1h
                        form.chiffre2.Text = chiffre2b
                    End If
                    form.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2b > chiffre1h) Then
                        form.chiffre1.Text = chiffre2b
                        form.chiffre2.Text = chiffre1h
                    Else
                        form.chiffre1.Text = chiffre1h
                        form.chiffre2.Text = chiffre2b
                    End If
                    form.signe1.Text = ":"
                End If


                ' Row 2 here is the left neighbour's d number against chiffre1g.
                If trd3 = 1 Then


                    If operation = 1 Then
                        form.chiffre3.Text = chiffre3d
                        form.chiffre4.Text = chiffre1g
                        form.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            form.chiffre3.Text = chiffre3d
                            form.chiffre4.Text = chiffre1g
                        Else
                            form.chiffre3.Text = chiffre1g
                            form.chiffre4.Text = chiffre3d
                        End If
                        form.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form.chiffre3.Text = chiffre3d
                            form.chiffre4.Text = chiffre1g
                        Else
                            form.chiffre3.Text = chiffre1g
                            form.chiffre4.Text = chiffre3d
                        End If
                        form.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            form.chiffre3.Text = chiffre3d
                            form.chiffre4.Text = chiffre1g
                        Else
                            form.chiffre3.Text = chiffre1g
                            form.chiffre4.Text = chiffre3d
                        End If
                        form.signe2.Text = ":"
                    End If
                End If
                ' Row 3 here is the right neighbour's g number against chiffre1d, filled under the
                ' same operation rules.
                If trh3 = 1 Then


                    If operation = 1 Then
                        form.chiffre5.Text = chiffre4g
                        form.chiffre6.Text = chiffre1d
                        form.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4g > chiffre1d) Then
                            form.chiffre5.Text = chiffre4g
                            form.chiffre6.Text = chiffre1d
                        Else
                            form.chiffre5.Text = chiffre1d
                            form.chiffre6.Text = chiffre4g
                        End If
                        form.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form.chiffre5.Text = chiffre4g
                            form.chiffre6.Text = chiffre1d
                        Else
                            form.chiffre5.Text = chiffre1d
                            form.chiffre6.Text = chiffre4g
                        End If
                        form.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre4g > chiffre1d) Then
                            form.chiffre5.Text = chiffre4g
                            form.chiffre6.Text = chiffre1d
                        Else
                            form.chiffre5.Text = chiffre1d
                            form.chiffre6.Text = chiffre4g
                        End If
                        form.signe3.Text = ":"
                    End If
                End If
                ' Rows 2 and 3 are blanked as in the other modes when their neighbour is missing.
                If trd3 = 0 Then
                    form.chiffre3.Text = "/"
                    form.chiffre4.Text = "/"
                    form.resultat2.Text = "/"
                    form.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form.chiffre5.Text = "/"
                    form.chiffre6.Text = "/"
                    form.resultat3.Text = "/"
                    form.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form.total.Text = "/"
                    form.total.Enabled = False
                End If
                ' The label prefixes follow the same row-by-row rule as in modes 1 and 2.
                If chiffremultiple = 1 Then
                    form.m1.Text = nombrechiffre & " x"
                    form.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        form.m3.Text = nombrechiffre & " x"

                        form.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form.m5.Text = nombrechiffre & " x"
                        form.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'empechement boucle infinie
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no mode found an anchor, the tile is parked at triangle28_1's position; any
            ' drop undone earlier has already left through Exit Sub.
            triangle28_6.Top = triangle28_1.Top
            triangle28_6.Left = triangle28_1.Left
        End If
        ' The counter goes up by one for each anchored release and is shown in compteur. Drops
        ' undone by a clash or an overlap left earlier and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
    
End Class
