' Handles the release of the draggable tile triangle12_4 on the Panel1 board. It tries to dock the
' tile next to an already placed tile and checks that the touching edges have compatible colour
' codes. When a dock succeeds, it opens a calculseul form with one arithmetic exercise per matched
' edge. Three docking tries run in a fixed order (right of a tile, left of it, then below it), and
' each later try runs only if no earlier one set its flag. Form-level fields carry the state:
' couleur1 and couleur go through couleur_triangle, chiffre goes through chiffrage into chiffred,
' chiffreg or chiffreb, and the tr flags record which edges matched.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path after the right-click branch ends in one of two ways: the tile is left docked and
    ''' disabled, or it is moved back to triangle12_1's position.
    ''' </summary>
    Private Sub triangle12_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_4.MouseUpEvent
        ' There is one form variable per docking try, and at most one of them is created and shown
        ' in a call.
        Dim monTag4 As calculseul
        Dim monTag5 As calculseul
        Dim monTag6 As calculseul
        ' In this event, button 2 is the right button and 1 is the left. A right click shows
        ' triangle12_5 in place of this tile, and the rest of the routine does not run for
        ' triangle12_4.
        If (e.button = 2) Then
            triangle12_4.Visible = False
            triangle12_5.Visible = True
            triangle12_5.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag by clearing _mouseDown. Any other button value skips this
        ' but still runs the docking checks below.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release. Their number (1, 2 or 3) tells which try
        ' docked the tile, and trd and trh tell which extra edges matched. The form-building
        ' blocks below test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three edge values fixed for triangle12_4. Each exercise pairs one of them
        ' with the value read from the touching edge of a neighbour.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1h = 9
        '===========
        For a = 1 To 61
            ' First try: dock to the right of a placed tile. Only the names triangleN_1, _3 and _5
            ' for N from 1 to 61 are scanned, and each name is matched by a full pass over
            ' Panel1.Controls.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is how a docked tile is marked. The
                        ' drop must also leave this tile's Top more than one triangle1_1 height
                        ' above socle1's Top; drops lower down are never docked.
                        If (Not (ctrl.Enabled) And triangle12_4.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle7_3 gives the key coul7_3d. couleur_triangle is called with
                            ' that key, and the outcome is then read from couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way around the spot 30 pixels
                            ' right of the candidate. Example: a candidate at Top 100, Left 200
                            ' and a drop at Top 105, Left 238 give 5 and 238-200-30 = 8, both in
                            ' range.
                            If ((triangle12_4.Top - ctrl.Top <= 10 And triangle12_4.Top - ctrl.Top >= -10) And (triangle12_4.Left - ctrl.Left - 30 <= 10 And triangle12_4.Left - ctrl.Left - 30 >= -10)) Then
                                ' Only colour codes 3 or 4 are accepted on this edge. Code 4
                                ' passes every edge test in this routine.
                                If ((couleur = 3) Or (couleur = 4)) Then
                                    ' chiffrage turns the same key into the neighbour's edge
                                    ' value, read back from chiffred. That value becomes
                                    ' chiffre2d, the neighbour's operand in the first exercise
                                    ' row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps to the exact spot, so the later neighbour and
                                    ' overlap tests can compare with exact equality. In the
                                    ' example above it lands at Top 100, Left 230.
                                    triangle12_4.Top = ctrl.Top
                                    triangle12_4.Left = ctrl.Left + 30
                                    ' Disabling is the docked mark, the same one the candidate
                                    ' scans look for on other tiles.
                                    triangle12_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A close neighbour with an incompatible colour rejects the
                                    ' drop at once. The tile returns to triangle12_1's position,
                                    ' and the later tries and the counter are skipped.
                                    triangle12_4.Top = triangle12_1.top
                                    triangle12_4.Left = triangle12_1.left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next

        Next
        '==========enonce==========
        If (trg1 = 1) Then
            ' The tile is docked on the right, so the code looks for a second placed tile exactly
            ' 30 pixels further right at the same Top.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not (ctrl2.Enabled) Then
                                ' That neighbour's g edge is checked, and it must carry colour
                                ' code 1 or 4.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle12_4.Left + 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top) Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g and trd1 feed the second exercise row of the
                                        ' form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile is already disabled by the dock at this point,
                                        ' so the rejection re-enables it as well as moving it
                                        ' back.
                                        triangle12_4.Top = triangle12_1.top
                                        triangle12_4.Left = triangle12_1.left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next


        End If
        '==========
        If (trg1 = 1) Then
            ' Third edge: a placed tile exactly 53 pixels above with the same Left, checked on its
            ' b edge with colour code 2 or 4. A match fills chiffre4b and trh1 for the third row.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If Not (ctrl3.Enabled) Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                ' 53 is the vertical offset between a tile and the one it docks
                                ' under. The third try uses the same value when it snaps a tile
                                ' below another.
                                If (triangle12_4.Top - 53 = ctrl3.Top And triangle12_4.Left = ctrl3.Left) Then
                                    If (couleur = 2 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A colour mismatch above undoes the whole dock, including
                                        ' the edge values already read.
                                        triangle12_4.Top = triangle12_1.top
                                        triangle12_4.Left = triangle12_1.left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next

                Next

            Next

        End If
        ' Overlap check after the try: if a disabled tile named _2, _4 or _6 sits at exactly this
        ' Top and Left, the drop is undone. triangle12_4 is itself in this name set, so it is
        ' excluded by name to avoid matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not (ctrl4.Enabled) Then
                            If (triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle12_4")) Then
                                ' The spot is taken, so the tile is freed and returned to
                                ' triangle12_1's position, and no calculseul form is opened.
                                triangle12_4.Enabled = True
                                triangle12_4.Top = triangle12_1.Top
                                triangle12_4.Left = triangle12_1.Left
                                triangle12_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful dock. Timer2 is
            ' started and valide.Text set to "1" every time a form opens.
            monTag4 = New calculseul
            monTag4.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the exercise: 1 addition (+), 2 subtraction (-), 3 multiplication
            ' (x), 4 division (:). Any other value leaves chiffre1, chiffre2 and signe1 as the new
            ' form sets them.
            If (operation = 1) Then
                ' In addition, the neighbour's value is written first.
                monTag4.chiffre1.Text = chiffre2d
                monTag4.chiffre2.Text = chiffre1g
                monTag4.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' For subtraction, the value that compares greater goes first. Example: chiffre2d
                ' 5 and chiffre1g 3 give 5 - 3, while chiffre2d 2 gives 3 - 2. Equal values take
                ' the Else branch, which yields the same pair.
                If (chiffre2d > chiffre1g) Then
                    monTag4.chiffre1.Text = chiffre2d
                    monTag4.chiffre2.Text = chiffre1g
                Else
                    monTag4.chiffre1.Text = chiffre1g
                    monTag4.chiffre2.Text = chiffre2d
                End If

                monTag4.signe1.Text = "-"
            ElseIf (operation = 3) Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with equal odds. A 1 puts the neighbour's value first; a 2 puts this tile's
                ' value first.
                mul = Int((2 * Rnd()) + 1)
                If (mul = 1) Then
                    monTag4.chiffre1.Text = chiffre2d
                    monTag4.chiffre2.Text = chiffre1g
                Else
                    monTag4.chiffre1.Text = chiffre1g
                    monTag4.chiffre2.Text = chiffre2d
                End If

                monTag4.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division uses the same greater-first order as subtraction.
                If (chiffre2d > chiffre1g) Then
                    monTag4.chiffre1.Text = chiffre2d
                    monTag4.chiffre2.Text = chiffre1g
                Else
                    monTag4.chiffre1.Text = chiffre1g
                    monTag4.chiffre2.Text = chiffre2d
                End If

                monTag4.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with chiffre1d under the same operation rules as the first row.
            If trd1 = 1 Then
                If (operation = 1) Then
                    monTag4.chiffre3.Text = chiffre3g
                    monTag4.chiffre4.Text = chiffre1d
                    monTag4.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre3g > chiffre1d) Then
                        monTag4.chiffre3.Text = chiffre3g
                        monTag4.chiffre4.Text = chiffre1d
                    Else
                        monTag4.chiffre3.Text = chiffre1d
                        monTag4.chiffre4.Text = chiffre3g
                    End If

                    monTag4.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    ' Each multiplication row draws its own random order, so rows of one form can
                    ' be ordered differently.
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        monTag4.chiffre3.Text = chiffre3g
                        monTag4.chiffre4.Text = chiffre1d
                    Else
                        monTag4.chiffre3.Text = chiffre1d
                        monTag4.chiffre4.Text = chiffre3g
                    End If

                    monTag4.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre3g > chiffre1d) Then
                        monTag4.chiffre3.Text = chiffre3g
                        monTag4.chiffre4.Text = chiffre1d
                    Else
                        monTag4.chiffre3.Text = chiffre1d
                        monTag4.chiffre4.Text = chiffre3g
                    End If

                    monTag4.signe2.Text = ":"
                End If

            End If
            ' The third row is filled only when the tile above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If (operation = 1) Then
                    monTag4.chiffre5.Text = chiffre4b
                    monTag4.chiffre6.Text = chiffre1h
                    monTag4.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre4b > chiffre1h) Then
                        monTag4.chiffre5.Text = chiffre4b
                        monTag4.chiffre6.Text = chiffre1h
                    Else
                        monTag4.chiffre5.Text = chiffre1h
                        monTag4.chiffre6.Text = chiffre4b
                    End If

                    monTag4.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        monTag4.chiffre5.Text = chiffre4b
                        monTag4.chiffre6.Text = chiffre1h
                    Else
                        monTag4.chiffre5.Text = chiffre1h
                        monTag4.chiffre6.Text = chiffre4b
                    End If
                    monTag4.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre4b > chiffre1h) Then
                        monTag4.chiffre5.Text = chiffre4b
                        monTag4.chiffre6.Text = chiffre1h
                    Else
                        monTag4.chiffre5.Text = chiffre1h
                        monTag4.chiffre6.Text = chiffre4b
                    End If
                    monTag4.signe3.Text = ":"
                End If
            End If
            ' Unmatched rows are filled with "/" and their result fields are disabled, so they
            ' take no input.
            If (trd1 = 0) Then
                monTag4.chiffre3.Text = "/"
                monTag4.chiffre4.Text = "/"
                monTag4.resultat2.Text = "/"
                monTag4.resultat2.Enabled = False
            End If
            If (trh1 = 0) Then
                monTag4.chiffre5.Text = "/"
                monTag4.chiffre6.Text = "/"
                monTag4.resultat3.Text = "/"
                monTag4.resultat3.Enabled = False
            End If
            ' The total field is also blanked and disabled when neither extra row matched, leaving
            ' just the first exercise.
            If (trd1 = 0 And trh1 = 0) Then
                monTag4.total.Text = "/"
                monTag4.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each live row's m labels get nombrechiffre followed by "
            ' x". For example, a nombrechiffre of 10 gives "10 x". The m labels of blanked rows
            ' are left as the new form sets them.
            If (chiffremultiple = 1) Then
                monTag4.m1.Text = nombrechiffre & " x"
                monTag4.m2.Text = nombrechiffre & " x"
                If (trd1 = 1) Then
                    monTag4.m3.Text = nombrechiffre & " x"
                    monTag4.m4.Text = nombrechiffre & " x"
                End If
                If (trh1 = 1) Then
                    monTag4.m5.Text = nombrechiffre & " x"
                    monTag4.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        '**************************************************************************************
        '=============================trg non 
        '****************************************************************************************
        If (trg1 = 0) Then
            '===========
            For a = 1 To 61
                ' Second try, run only when the first did not dock: dock to the left of a placed
                ' tile, matching its g edge with colour code 1 or 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (Not (ctrl.Enabled) And triangle12_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Here the target spot is 30 pixels left of the candidate, where
                                ' Left - ctrl.Left + 30 is zero. Example: candidate Left 200 and
                                ' drop Left 165 give 165-200+30 = -5, which is in range, so the
                                ' tile snaps to Left 170.
                                If ((triangle12_4.Top - ctrl.Top <= 10 And triangle12_4.Top - ctrl.Top >= -10) And (triangle12_4.Left - ctrl.Left + 30 <= 10 And triangle12_4.Left - ctrl.Left + 30 >= -10)) Then
                                    If ((couleur = 1) Or (couleur = 4)) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_4.Top = ctrl.Top
                                        triangle12_4.Left = ctrl.Left - 30
                                        triangle12_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this try, and nothing in this
                                        ' routine reads or clears it.
                                        gauche = 1
                                    Else
                                        triangle12_4.Top = triangle12_1.top
                                        triangle12_4.Left = triangle12_1.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            '==========
            If (trg2 = 1) Then
                ' Second edge for a left dock: a placed tile exactly 30 pixels further left,
                ' checked on its d edge with colour code 3 or 4. A match fills chiffre3d and trd2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not (ctrl2.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle12_4.Left - 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first try, a rejection after the dock
                                            ' re-enables the tile and sends it back.
                                            triangle12_4.Top = triangle12_1.top
                                            triangle12_4.Left = triangle12_1.left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next


            End If
            '==========
            If (trg2 = 1) Then
                ' The third edge uses the same above-neighbour test as the first try and fills
                ' chiffre4b and trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not (ctrl3.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle12_4.Top - 53 = ctrl3.Top And triangle12_4.Left = ctrl3.Left) Then
                                        If (couleur = 2 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.top
                                            triangle12_4.Left = triangle12_1.left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next

                Next
            End If
            '===============================
            For h = 1 To 61
                ' This is the same overlap check as after the first try. It undoes this try's dock
                ' if another placed even-numbered tile holds the spot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not (ctrl4.Enabled) Then
                                If (triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle12_4")) Then
                                    triangle12_4.Enabled = True
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    triangle12_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            '===============================
            If trg2 = 1 Then
                ' Form for a left dock. The rows pair chiffre2g with chiffre1d, chiffre3d with
                ' chiffre1g, and chiffre4b with chiffre1h, under the same operation rules.
                monTag5 = New calculseul
                monTag5.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If (operation = 1) Then
                    monTag5.chiffre1.Text = chiffre2g
                    monTag5.chiffre2.Text = chiffre1d
                    monTag5.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre2g > chiffre1d Then
                        monTag5.chiffre1.Text = chiffre2g
                        monTag5.chiffre2.Text = chiffre1d
                    Else
                        monTag5.chiffre1.Text = chiffre1d
                        monTag5.chiffre2.Text = chiffre2g
                    End If

                    monTag5.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        monTag5.chiffre1.Text = chiffre2g
                        monTag5.chiffre2.Text = chiffre1d
                    Else
                        monTag5.chiffre1.Text = chiffre1d
                        monTag5.chiffre2.Text = chiffre2g
                    End If
                    monTag5.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2g > chiffre1d Then
                        monTag5.chiffre1.Text = chiffre2g
                        monTag5.chiffre2.Text = chiffre1d
                    Else
                        monTag5.chiffre1.Text = chiffre1d
                        monTag5.chiffre2.Text = chiffre2g
                    End If
                    monTag5.signe1.Text = ":"
                End If

                If (trd2 = 1) Then

                    If (operation = 1) Then
                        monTag5.chiffre3.Text = chiffre3d
                        monTag5.chiffre4.Text = chiffre1g
                        monTag5.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            monTag5.chiffre3.Text = chiffre3d
                            monTag5.chiffre4.Text = chiffre1g
                        Else
                            monTag5.chiffre3.Text = chiffre1g
                            monTag5.chiffre4.Text = chiffre3d
                        End If
                        monTag5.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            monTag5.chiffre3.Text = chiffre3d
                            monTag5.chiffre4.Text = chiffre1g
                        Else
                            monTag5.chiffre3.Text = chiffre1g
                            monTag5.chiffre4.Text = chiffre3d
                        End If
                        monTag5.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            monTag5.chiffre3.Text = chiffre3d
                            monTag5.chiffre4.Text = chiffre1g
                        Else
                            monTag5.chiffre3.Text = chiffre1g
                            monTag5.chiffre4.Text = chiffre3d
                        End If
                        monTag5.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        monTag5.chiffre5.Text = chiffre4b
                        monTag5.chiffre6.Text = chiffre1h
                        monTag5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            monTag5.chiffre5.Text = chiffre4b
                            monTag5.chiffre6.Text = chiffre1h
                        Else
                            monTag5.chiffre5.Text = chiffre1h
                            monTag5.chiffre6.Text = chiffre4b
                        End If
                        monTag5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monTag5.chiffre5.Text = chiffre4b
                            monTag5.chiffre6.Text = chiffre1h
                        Else
                            monTag5.chiffre5.Text = chiffre1h
                            monTag5.chiffre6.Text = chiffre4b
                        End If
                        monTag5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            monTag5.chiffre5.Text = chiffre4b
                            monTag5.chiffre6.Text = chiffre1h
                        Else
                            monTag5.chiffre5.Text = chiffre1h
                            monTag5.chiffre6.Text = chiffre4b
                        End If
                        monTag5.signe3.Text = ":"
                    End If

                End If
                ' Blanking of unmatched rows, the total field and the m prefixes follow the first
                ' try's rules, using the trd2 and trh2 flags.
                If (trd2 = 0) Then
                    monTag5.chiffre3.Text = "/"
                    monTag5.chiffre4.Text = "/"
                    monTag5.resultat2.Text = "/"
                    monTag5.resultat2.Enabled = False
                End If
                If (trh2 = 0) Then
                    monTag5.chiffre5.Text = "/"
                    monTag5.chiffre6.Text = "/"
                    monTag5.resultat3.Text = "/"
                    monTag5.resultat3.Enabled = False
                End If
                If (trd2 = 0 And trh2 = 0) Then
                    monTag5.total.Text = "/"
                    monTag5.total.Enabled = False
                End If
                If (chiffremultiple = 1) Then
                    monTag5.m1.Text = nombrechiffre & " x"
                    monTag5.m2.Text = nombrechiffre & " x"
                    If (trd2 = 1) Then
                        monTag5.m3.Text = nombrechiffre & " x"
                        monTag5.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh2 = 1) Then
                        monTag5.m5.Text = nombrechiffre & " x"
                        monTag5.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        If (trg1 = 0 And trg2 = 0) Then
            ' Third try, run only when neither side docked: dock below a placed tile, matching its
            ' b edge with colour code 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (Not (ctrl.Enabled) And triangle12_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The target spot is 53 pixels below the candidate at the same
                                ' Left. Example: candidate Top 100 and drop Top 150 give
                                ' 150-100-53 = -3, which is in range, so the tile snaps to Top
                                ' 153.
                                If ((triangle12_4.Top - ctrl.Top - 53 <= 10 And triangle12_4.Top - ctrl.Top - 53 >= -10) And (triangle12_4.Left - ctrl.Left <= 10 And triangle12_4.Left - ctrl.Left >= -10)) Then
                                    If ((couleur = 2) Or (couleur = 4)) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle12_4.Top = ctrl.Top + 53
                                        triangle12_4.Left = ctrl.Left
                                        triangle12_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle12_4.Top = triangle12_1.top
                                        triangle12_4.Left = triangle12_1.left
                                        ' Unlike the neighbour rejections, this one runs before
                                        ' the tile is disabled in this try, so Enabled is not
                                        ' restored.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            '==========
            If (trg3 = 1) Then
                ' When docked below, a placed tile 30 pixels to the left is checked on its d edge.
                ' A match fills chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not (ctrl2.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle12_4.Left - 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.top
                                            triangle12_4.Left = triangle12_1.left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next


            End If
            '==========
            If (trg3 = 1) Then
                ' A placed tile 30 pixels to the right is checked on its g edge and fills
                ' chiffre4g and trh3. In this try the third row comes from a side neighbour, not
                ' the tile above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If Not (ctrl3.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If (triangle12_4.Left + 30 = ctrl3.Left And triangle12_4.Top = ctrl3.Top) Then

                                        If (couleur = 1 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.top
                                            triangle12_4.Left = triangle12_1.left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next

                Next

            End If
            '============================
            For h = 1 To 61
                ' This is the overlap check again, undoing a dock below if the spot is already
                ' taken.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not (ctrl4.Enabled) Then
                                If (triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle12_4")) Then
                                    triangle12_4.Enabled = True
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    triangle12_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Form for a dock below. The rows pair chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                monTag6 = New calculseul
                monTag6.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If (operation = 1) Then
                    monTag6.chiffre1.Text = chiffre2b
                    monTag6.chiffre2.Text = chiffre1h
                    monTag6.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre2b > chiffre1h Then
                        monTag6.chiffre1.Text = chiffre2b
                        monTag6.chiffre2.Text = chiffre1h
                    Else
                        monTag6.chiffre1.Text = chiffre1h
                        monTag6.chiffre2.Text = chiffre2b
                    End If

                    monTag6.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        monTag6.chiffre1.Text = chiffre2b
                        monTag6.chiffre2.Text = chiffre1h
                    Else
                        monTag6.chiffre1.Text = chiffre1h
                        monTag6.chiffre2.Text = chiffre2b
                    End If
                    monTag6.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2b > chiffre1h) Then
                        monTag6.chiffre1.Text = chiffre2b
                        monTag6.chiffre2.Text = chiffre1h
                    Else
                        monTag6.chiffre1.Text = chiffre1h
                        monTag6.chiffre2.Text = chiffre2b

                    End If
                    monTag6.signe1.Text = ":"
                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        monTag6.chiffre3.Text = chiffre3d
                        monTag6.chiffre4.Text = chiffre1g
                        monTag6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            monTag6.chiffre3.Text = chiffre3d
                            monTag6.chiffre4.Text = chiffre1g
                        Else
                            monTag6.chiffre3.Text = chiffre1g
                            monTag6.chiffre4.Text = chiffre3d
                        End If
                        monTag6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monTag6.chiffre3.Text = chiffre3d
                            monTag6.chiffre4.Text = chiffre1g
                        Else
                            monTag6.chiffre3.Text = chiffre1g
                            monTag6.chiffre4.Text = chiffre3d
                        End If
                        monTag6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            monTag6.chiffre3.Text = chiffre3d
                            monTag6.chiffre4.Text = chiffre1g
                        Else
                            monTag6.chiffre3.Text = chiffre1g
                            monTag6.chiffre4.Text = chiffre3d
                        End If
                        monTag6.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        monTag6.chiffre5.Text = chiffre4g
                        monTag6.chiffre6.Text = chiffre1d
                        monTag6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            monTag6.chiffre5.Text = chiffre4g
                            monTag6.chiffre6.Text = chiffre1d
                        Else
                            monTag6.chiffre5.Text = chiffre1d
                            monTag6.chiffre6.Text = chiffre4g
                        End If
                        monTag6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monTag6.chiffre5.Text = chiffre4g
                            monTag6.chiffre6.Text = chiffre1d
                        Else
                            monTag6.chiffre5.Text = chiffre1d
                            monTag6.chiffre6.Text = chiffre4g
                        End If
                        monTag6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            monTag6.chiffre5.Text = chiffre4g
                            monTag6.chiffre6.Text = chiffre1d
                        Else
                            monTag6.chiffre5.Text = chiffre1d
                            monTag6.chiffre6.Text = chiffre4g
                        End If
                        monTag6.signe3.Text = ":"
                    End If

                End If
                ' Blanking and the m prefixes follow the same rules, driven by trd3 and trh3.
                If trd3 = 0 Then
                    monTag6.chiffre3.Text = "/"
                    monTag6.chiffre4.Text = "/"
                    monTag6.resultat2.Text = "/"
                    monTag6.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    monTag6.chiffre5.Text = "/"
                    monTag6.chiffre6.Text = "/"
                    monTag6.resultat3.Text = "/"
                    monTag6.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    monTag6.total.Text = "/"
                    monTag6.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    monTag6.m1.Text = nombrechiffre & " x"
                    monTag6.m2.Text = nombrechiffre & " x"
                    If (trd3 = 1) Then
                        monTag6.m3.Text = nombrechiffre & " x"
                        monTag6.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh3 = 1) Then
                        monTag6.m5.Text = nombrechiffre & " x"
                        monTag6.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No try docked the tile, so it goes back to triangle12_1's position. Enabled is left
        ' alone, because every path that disables the tile also sets one of these three flags.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            triangle12_4.Top = triangle12_1.top
            triangle12_4.Left = triangle12_1.left
        End If
        ' Each successful dock adds one to compteurtriangle and shows the new count in compteur.
        ' Rejected and overlapping drops exit earlier and are not counted.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
