' Handles the release of the draggable triangle tile triangle25_6 on Panel1 and decides whether it
' locks into place against a tile that is already placed. The code tries three attachment modes in
' a fixed order: to the right of, to the left of, then below a disabled odd-suffixed tile. Each
' mode needs the drop to land within 10 pixels of the slot and the touching edge colours to agree.
' Once snapped, the exact neighbours on the tile's other sides are checked the same way, and a
' disabled even-suffixed tile already on that spot rejects the drop. The code sets couleur1 or
' chiffre, calls couleur_triangle or chiffrage, then reads couleur or chiffred/chiffreg/chiffreb,
' so these form-level fields carry the helpers' inputs and results. An accepted drop opens a
' calculseul window with one exercise row per touching edge pair and increments the placed-tile
' counter; every rejection returns the tile to triangle25_1's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The drop position is the tile's Top and Left at release. Nothing in this handler moves the
    ''' tile except snapping it onto a slot or sending it back to triangle25_1's position.
    ''' </summary>
    Private Sub triangle25_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_6.MouseUpEvent
        ' A right-click hides this tile and brings triangle25_1 to the front, then leaves, so
        ' the drop checks below do not run for the hidden tile.
        If e.button = 2 Then
            triangle25_6.Visible = False
            triangle25_1.Visible = True
            triangle25_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A middle-button release leaves _mouseDown as it
        ' is but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release so that results from an earlier drop cannot
        ' leak in. trg1, trg2 and trg3 record which attachment mode matched. trd1..trd3 and
        ' trh1..trh3 record whether the second and third exercise rows exist for that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the tile's fixed edge numbers for its g, d and h edges. Each is paired with
        ' the number on the neighbouring edge it touches; for example, chiffre1g is paired with
        ' the target's d number when the tile sits to the target's right.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 4

        ' Mode 1 looks for a placed tile whose right side this one can attach to. Candidate names
        ' run from triangle1_1 to triangle61_5 with the odd suffixes 1, 3 and 5 only. Each name is
        ' matched against the whole of Panel1.Controls, so one scan makes 183 passes over the
        ' control list.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed tile. A candidate is
                        ' considered only while this tile's Top is above socle1's Top by more than
                        ' triangle1_1's height, so a release on or near the base does not attach
                        ' in this mode.
                        If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle25_3 gives the key coul25_3d. The trailing letter picks
                            ' which edge of the candidate is wanted, here d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur_triangle is relied
                            ' on to turn the key in couleur1 into a colour code in couleur.
                            couleur_triangle()
                            ' This is a tolerance box of ±10 pixels around the slot on the
                            ' candidate's right, at its Left + 30. Example: a candidate at Top
                            ' 100, Left 200 accepts a drop with Top from 90 to 110 and Left from
                            ' 220 to 240.
                            If triangle25_6.Top - ctrl.Top <= 10 And triangle25_6.Top - ctrl.Top >= -10 And triangle25_6.Left - (ctrl.Left + 30) <= 10 And triangle25_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d edge must show colour 2, or 4, which every
                                ' edge check in this handler accepts. Any other code rejects the
                                ' drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage gets the same key, and chiffred is read after it,
                                    ' so chiffre2d ends up with the number on the candidate's d
                                    ' edge for row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps exactly onto the slot; in the example above
                                    ' it ends at Top 100, Left 230. Exact coordinates matter
                                    ' because the neighbour and occupancy checks below compare
                                    ' positions with = rather than with a tolerance.
                                    triangle25_6.Top = ctrl.Top
                                    triangle25_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. That is the same
                                    ' state the scans test for, which is why the occupancy scan
                                    ' below has to exclude this tile by name.
                                    triangle25_6.Enabled = False
                                    ' The scan does not stop here. A later candidate whose box
                                    ' also contains the snapped position would run this branch
                                    ' again and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile goes back to triangle25_1's
                                    ' spot and the handler ends. No calculseul window opens and
                                    ' the counter is not incremented.
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' With the tile on the grid, this looks for a placed tile exactly 30 pixels to its right
        ' at the same Top. Example: a tile at Left 230 looks for a neighbour at Left 260.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' That neighbour's g edge touches this tile's d edge, so its g
                                ' colour is fetched here.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle25_6.Left + 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then
                                    ' The right neighbour's g edge must be colour 1 or 4. Its
                                    ' number becomes chiffre3g, the operand paired with chiffre1d
                                    ' in row 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap. The tile is
                                        ' re-enabled as well as moved back, because it was
                                        ' disabled when it snapped.
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        triangle25_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Third edge: a placed tile exactly 53 pixels above, at the same Left, must show colour 3
        ' or 4 on its b edge. Its number becomes chiffre4b, paired with chiffre1h in row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle25_6.Top - 53 = ctrl3.Top And triangle25_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        triangle25_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' The occupancy check runs after the neighbour checks, whatever trg1 is. Any disabled
        ' even-suffixed tile (triangle1_2 to triangle61_6) at exactly this Top and Left means the
        ' spot is taken. When trg1 is 0, the unsnapped drop position is compared, and a hit ends
        ' the handler before modes 2 and 3 are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from finding itself, since it was
                            ' disabled when it snapped. On a hit the numbers collected above are
                            ' thrown away, because the handler ends before any window or counter
                            ' update.
                            If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                triangle25_6.Enabled = True
                                triangle25_6.Top = triangle25_1.Top
                                triangle25_6.Left = triangle25_1.Left
                                triangle25_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Mode 1 matched, so the exercise window is built. Row 1 always exists here, pairing the
        ' target's d number with chiffre1g. Rows 2 and 3 are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            ' A new calculseul is created and shown for each accepted drop. Its operand, sign and
            ' answer controls are written after Show.
            Dim calculer As New calculseul
            calculer.Show()
            ' operation picks the arithmetic: 1 adds, 2 subtracts, 3 multiplies and 4 divides. For
            ' any other value, no operands or sign are written to row 1.
            If operation = 1 Then
                calculer.chiffre1.Text = chiffre2d
                calculer.chiffre2.Text = chiffre1g
                calculer.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the difference is not negative.
                ' Example, with numeric values: chiffre2d = 3 against chiffre1g = 9 fails 3 > 9,
                ' so the row reads 9 - 3.
                If chiffre2d > chiffre1g Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d
                End If
                calculer.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields only 1 or 2, because Rnd returns a value from 0 up to
                ' but not including 1. The coin flip only decides which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d

                End If
                calculer.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, as the dividend shown before the ':'
                ' sign.
                If chiffre2d > chiffre1g Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d
                End If
                calculer.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d and uses the same
            ' per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculer.chiffre3.Text = chiffre3g
                    calculer.chiffre4.Text = chiffre1d
                    calculer.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If
                    calculer.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If
                    calculer.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If
                    calculer.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h in the same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculer.chiffre5.Text = chiffre4b
                    calculer.chiffre6.Text = chiffre1h
                    calculer.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculer.chiffre5.Text = chiffre4b
                        calculer.chiffre6.Text = chiffre1h
                    Else
                        calculer.chiffre5.Text = chiffre1h
                        calculer.chiffre6.Text = chiffre4b
                    End If
                    calculer.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer.chiffre5.Text = chiffre4b
                        calculer.chiffre6.Text = chiffre1h
                    Else
                        calculer.chiffre5.Text = chiffre1h
                        calculer.chiffre6.Text = chiffre4b

                    End If
                    calculer.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculer.chiffre5.Text = chiffre4b
                        calculer.chiffre6.Text = chiffre1h
                    Else
                        calculer.chiffre5.Text = chiffre1h
                        calculer.chiffre6.Text = chiffre4b
                    End If
                    calculer.signe3.Text = ":"
                End If
            End If
            ' With no right neighbour, row 2 is blanked with "/" and its answer box resultat2 is
            ' disabled so it takes no input.
            If trd1 = 0 Then
                calculer.chiffre3.Text = "/"
                calculer.chiffre4.Text = "/"
                calculer.resultat2.Text = "/"
                calculer.resultat2.Enabled = False
            End If
            ' With no tile above, row 3 is blanked with "/" and resultat3 is disabled.
            If trh1 = 0 Then
                calculer.chiffre5.Text = "/"
                calculer.chiffre6.Text = "/"
                calculer.resultat3.Text = "/"
                calculer.resultat3.Enabled = False
            End If
            ' With only row 1 present there is nothing to total, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculer.total.Text = "/"
                calculer.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a used row gets nombrechiffre and " x" in
            ' front. For example, nombrechiffre 10 turns m1 into "10 x". Rows blanked with "/" get
            ' no prefix.
            If chiffremultiple = 1 Then
                calculer.m1.Text = nombrechiffre & " x"
                calculer.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculer.m3.Text = nombrechiffre & " x"
                    calculer.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculer.m5.Text = nombrechiffre & " x"
                    calculer.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 is tried only when mode 1 found no target. It attaches the tile to the left of a
        ' placed tile, so this tile's d edge meets the target's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This tolerance box is centred on the candidate's Left - 30.
                                ' Example: a candidate at Top 100, Left 200 accepts Top from 90 to
                                ' 110 and Left from 160 to 180, then snaps the tile to Left 170.
                                If triangle25_6.Top - ctrl.Top <= 10 And triangle25_6.Top - ctrl.Top >= -10 And triangle25_6.Left - (ctrl.Left - 30) <= 10 And triangle25_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate's g edge must be colour 1 or 4. Its number
                                    ' becomes chiffre2g, paired with chiffre1d in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_6.Top = ctrl.Top
                                        triangle25_6.Left = ctrl.Left - 30
                                        triangle25_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' This looks for a placed tile exactly 30 pixels to the left. Its d edge meets this
            ' tile's g edge, so it must be colour 2 or 4, giving chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_6.Left - 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The tile above is checked exactly as in mode 1, giving chiffre4b against chiffre1h
            ' for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle25_6.Top - 53 = ctrl3.Top And triangle25_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the same occupancy check as in mode 1, now for the mode-2 position; a hit
            ' undoes the snap and ends the handler before mode 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                    triangle25_6.Enabled = True
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    triangle25_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Mode-2 window: row 1 pairs chiffre2g with chiffre1d, using the same per-operation
            ' ordering and random factor order as mode 1.
            If trg2 = 1 Then
                Dim calculer As New calculseul
                calculer.Show()
                If operation = 1 Then
                    calculer.chiffre1.Text = chiffre2g
                    calculer.chiffre2.Text = chiffre1d
                    calculer.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculer.chiffre1.Text = chiffre2g
                        calculer.chiffre2.Text = chiffre1d
                    Else
                        calculer.chiffre1.Text = chiffre1d
                        calculer.chiffre2.Text = chiffre2g
                    End If
                    calculer.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer.chiffre1.Text = chiffre2g
                        calculer.chiffre2.Text = chiffre1d
                    Else
                        calculer.chiffre1.Text = chiffre1d
                        calculer.chiffre2.Text = chiffre2g

                    End If
                    calculer.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculer.chiffre1.Text = chiffre2g
                        calculer.chiffre2.Text = chiffre1d
                    Else
                        calculer.chiffre1.Text = chiffre1d
                        calculer.chiffre2.Text = chiffre2g
                    End If
                    calculer.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculer.chiffre3.Text = chiffre3d
                        calculer.chiffre4.Text = chiffre1g
                        calculer.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If
                        calculer.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If
                        calculer.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If
                        calculer.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is the upper neighbour's chiffre4b against chiffre1h, as in mode 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculer.chiffre5.Text = chiffre4b
                        calculer.chiffre6.Text = chiffre1h
                        calculer.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculer.chiffre5.Text = chiffre4b
                            calculer.chiffre6.Text = chiffre1h
                        Else
                            calculer.chiffre5.Text = chiffre1h
                            calculer.chiffre6.Text = chiffre4b
                        End If
                        calculer.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer.chiffre5.Text = chiffre4b
                            calculer.chiffre6.Text = chiffre1h
                        Else
                            calculer.chiffre5.Text = chiffre1h
                            calculer.chiffre6.Text = chiffre4b

                        End If
                        calculer.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculer.chiffre5.Text = chiffre4b
                            calculer.chiffre6.Text = chiffre1h
                        Else
                            calculer.chiffre5.Text = chiffre1h
                            calculer.chiffre6.Text = chiffre4b
                        End If
                        calculer.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their answer boxes disabled as in mode 1, driven by
                ' the mode-2 flags.
                If trd2 = 0 Then
                    calculer.chiffre3.Text = "/"
                    calculer.chiffre4.Text = "/"
                    calculer.resultat2.Text = "/"
                    calculer.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculer.chiffre5.Text = "/"
                    calculer.chiffre6.Text = "/"
                    calculer.resultat3.Text = "/"
                    calculer.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculer.total.Text = "/"
                    calculer.total.Enabled = False
                End If

                ' The prefixes come from the same chiffremultiple and nombrechiffre fields and
                ' cover only the rows in use.
                If chiffremultiple = 1 Then
                    calculer.m1.Text = nombrechiffre & " x"
                    calculer.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculer.m3.Text = nombrechiffre & " x"
                        calculer.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculer.m5.Text = nombrechiffre & " x"
                        calculer.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode 3 is tried only when neither side attachment matched. It places the tile under a
        ' placed tile, so this tile's h edge meets the target's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' This tolerance box is around the slot 53 pixels below the
                                ' candidate, at the same Left. Example: a candidate at Top 100,
                                ' Left 200 accepts Top from 143 to 163 and Left from 190 to 210,
                                ' then snaps the tile to Top 153, Left 200.
                                If triangle25_6.Top - ctrl.Top - 53 <= 10 And triangle25_6.Top - ctrl.Top - 53 >= -10 And (triangle25_6.Left - ctrl.Left <= 10 And triangle25_6.Left - ctrl.Left >= -10) Then
                                    ' The candidate's b edge must be colour 3 or 4. Its number
                                    ' becomes chiffre2b, paired with chiffre1h in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle25_6.Top = ctrl.Top + 53
                                        triangle25_6.Left = ctrl.Left
                                        triangle25_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The left neighbour must sit exactly 30 pixels away. Its d edge must be colour 2 or
            ' 4, and its number chiffre3d goes to row 2 against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_6.Left - 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The right neighbour must sit exactly 30 pixels away with its g edge colour 1 or 4.
            ' In this mode trh3 and row 3 record the right side, with chiffre4g against chiffre1d,
            ' rather than a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle25_6.Left + 30 = ctrl3.Left And triangle25_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the same occupancy check for the mode-3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                    triangle25_6.Enabled = True
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    triangle25_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Mode-3 window: row 1 is chiffre2b against chiffre1h, row 2 is chiffre3d against
            ' chiffre1g, and row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then
                Dim calculer As New calculseul
                calculer.Show()
                If operation = 1 Then
                    calculer.chiffre1.Text = chiffre2b
                    calculer.chiffre2.Text = chiffre1h
                    calculer.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculer.chiffre1.Text = chiffre2b
                        calculer.chiffre2.Text = chiffre1h
                    Else
                        calculer.chiffre1.Text = chiffre1h
                        calculer.chiffre2.Text = chiffre2b
                    End If
                    calculer.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer.chiffre1.Text = chiffre2b
                        calculer.chiffre2.Text = chiffre1h
                    Else
                        calculer.chiffre1.Text = chiffre1h
                        calculer.chiffre2.Text = chiffre2b
                    End If
                    calculer.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculer.chiffre1.Text = chiffre2b
                        calculer.chiffre2.Text = chiffre1h
                    Else
                        calculer.chiffre1.Text = chiffre1h
                        calculer.chiffre2.Text = chiffre2b
                    End If
                    calculer.signe1.Text = ":"
                End If
                ' Row 2 uses the same four operation cases as the other modes.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculer.chiffre3.Text = chiffre3d
                        calculer.chiffre4.Text = chiffre1g
                        calculer.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If
                        calculer.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d

                        End If
                        calculer.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If
                        calculer.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right neighbour's number with the tile's d number, following the
                ' same ordering rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculer.chiffre5.Text = chiffre4g
                        calculer.chiffre6.Text = chiffre1d
                        calculer.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculer.chiffre5.Text = chiffre4g
                            calculer.chiffre6.Text = chiffre1d
                        Else
                            calculer.chiffre5.Text = chiffre1d
                            calculer.chiffre6.Text = chiffre4g
                        End If
                        calculer.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer.chiffre5.Text = chiffre4g
                            calculer.chiffre6.Text = chiffre1d
                        Else
                            calculer.chiffre5.Text = chiffre1d
                            calculer.chiffre6.Text = chiffre4g
                        End If
                        calculer.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculer.chiffre5.Text = chiffre4g
                            calculer.chiffre6.Text = chiffre1d
                        Else
                            calculer.chiffre5.Text = chiffre1d
                            calculer.chiffre6.Text = chiffre4g
                        End If
                        calculer.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled from the mode-3 flags. Total is blanked
                ' only when both rows 2 and 3 are missing.
                If trd3 = 0 Then
                    calculer.chiffre3.Text = "/"
                    calculer.chiffre4.Text = "/"
                    calculer.resultat2.Text = "/"
                    calculer.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculer.chiffre5.Text = "/"
                    calculer.chiffre6.Text = "/"
                    calculer.resultat3.Text = "/"
                    calculer.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculer.total.Text = "/"
                    calculer.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculer.m1.Text = nombrechiffre & " x"
                    calculer.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculer.m3.Text = nombrechiffre & " x"
                        calculer.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculer.m5.Text = nombrechiffre & " x"
                        calculer.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No mode matched a target, which includes every drop outside the socle limit. The tile is
        ' put back at triangle25_1's position and stays visible.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_6.Top = triangle25_1.Top
            triangle25_6.Left = triangle25_1.Left
        End If
        ' This is reached only after an accepted placement, since every rejection left through
        ' Exit Sub. compteurtriangle counts placed tiles and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
