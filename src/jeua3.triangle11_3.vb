' Handles the release of one draggable triangle tile and decides whether the drop lands against a
' tile already placed; if it does, it builds an arithmetic exercise from the numbers on the sides
' that touch. Three placement passes are tried in order: against a tile to the left, against a
' tile to the right, then above a tile below, and each later pass runs only when no earlier one
' snapped the tile. Each pass snaps the tile, looks for exact neighbours on its other sides, and
' re-checks that no odd-indexed placed tile sits on the same spot. Any colour mismatch or overlap
' sends the tile back to triangle11_2's position and ends the handler. Fields outside this method
' carry the state between steps: the trg/trd/trh flags record which sides matched, the chiffre
' fields hold the paired numbers, and operation and chiffremultiple decide how the calculseul form
' is filled.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle11_3. Every early Exit Sub below skips the
    ''' move counter at the end, so only a drop that passes all colour and overlap checks is
    ''' counted.
    ''' </summary>
    Private Sub triangle11_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_3.MouseUpEvent
        ' The right button hides this tile and brings triangle11_4 to the front. The left button
        ' ends the drag. Nothing after this block runs for the right button.
        If e.button = 2 Then
            triangle11_3.Visible = False
            triangle11_4.Visible = True
            triangle11_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A button other than 1 or 2 leaves the flag as it is but
        ' still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are reset on every release so that a previous drop cannot leak into this
        ' one. trgN means that pass N snapped the tile; trdN and trhN mean that the second and
        ' third touching sides of that pass matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers of this tile. In the exercises below, chiffre1g is paired
        ' with a neighbour's d-side number, chiffre1d with a g-side number and chiffre1b with an
        ' h-side number.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 8

        'SI DEPLACEMENT GAUCHE
        For a = 1 To 61
            ' Pass 1 tries to place this tile 30 pixels to the right of a placed tile. Names
            ' triangle1_2 to triangle61_6 with an even second index are built and matched against
            ' Panel1's controls; odd-indexed tiles are only checked for overlap later.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The whole control collection is scanned once for each of the 61 × 3 = 183 names,
                ' so one release walks Panel1.Controls 183 times in this loop alone.
                For Each ctrl In Panel1.Controls
                    ' AndAlso keeps the other property reads to the control whose name matched. A
                    ' candidate must be disabled, which is how this code marks a placed tile (this
                    ' tile disables itself when it snaps). Its Top must also be less than
                    ' socle1.Top minus one triangle1_1 height, which leaves out controls at or
                    ' near socle1.
                    If (ctrl.Name = triangle) AndAlso ((ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height)) Then
                        ' Mid from position 9 drops the 8-character prefix "triangle", so
                        ' triangle7_4 gives the key "coul7_4d". couleur_triangle is called with
                        ' this key in couleur1, and couleur is tested right after it.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()

                        ' The snap window is ±10 pixels on each axis around the spot 30 pixels
                        ' right of the candidate. Example: a candidate at Left 100, Top 200 and a
                        ' drop at Left 135, Top 195 give 135 − 130 = 5 and 195 − 200 = −5, both
                        ' inside the window, so the drop matches.
                        If ((((triangle11_3.Top - ctrl.Top) <= 10) And ((triangle11_3.Top - ctrl.Top) >= -10)) And ((triangle11_3.Left - (ctrl.Left + 30)) <= 10) And ((triangle11_3.Left - (ctrl.Left + 30)) >= -10)) Then
                            ' The candidate's d side accepts only colour codes 2 and 4. Any other
                            ' code rejects the drop at once and returns the tile to triangle11_2's
                            ' position.
                            If couleur = 2 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffre is set before this call and chiffred is read after it,
                                ' giving the candidate's d-side number for row 1 of the exercise.
                                chiffrage()
                                chiffre2d = chiffred
                                ' The tile is moved to the exact grid spot so that the
                                ' exact-equality neighbour tests below can match, and it is
                                ' disabled so it counts as placed. The scan goes on: a later
                                ' candidate inside the window of the new position moves the tile
                                ' again and overwrites chiffre2d.
                                triangle11_3.Top = ctrl.Top
                                triangle11_3.Left = ctrl.Left + 30
                                triangle11_3.Enabled = False
                                trg1 = 1
                            Else
                                triangle11_3.Top = triangle11_2.Top
                                triangle11_3.Left = triangle11_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour: only a placed tile with a Left exactly 30 greater and an equal Top
        ' counts, which works because the snap above set exact coordinates. Its g side must be
        ' colour 1 or 4; otherwise the tile is put back and re-enabled so it can be dragged again.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with this tile snapped at Left 130, Top 200, a placed
                                ' tile at Left 160, Top 200 passes this test, while one at Left
                                ' 161 does not.
                                If ((triangle11_3.Left + 30) = ctrl2.Left) And (triangle11_3.Top = ctrl2.Top) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes row 2's partner for this tile's
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        triangle11_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Neighbour below: a placed tile with the same Left and a Top exactly 53 greater. Its h
        ' side must be colour 3 or 4, and its number becomes chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: this tile at Top 200 needs the lower tile at Top 253
                                ' and the same Left.
                                If ((triangle11_3.Top + 53) = ctrl3.Top) And (triangle11_3.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        triangle11_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'SI DEPLACEMENT HAUT
        For h = 1 To 61
            ' The overlap check runs whatever pass 1 found. Any placed odd-indexed tile at exactly
            ' this tile's Top and Left cancels the drop and returns this tile, re-enabled, to
            ' triangle11_2.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle11_3 itself is in this
                            ' odd-indexed set; once snapped it is disabled at exactly its own
                            ' position and would otherwise cancel every drop.
                            If (triangle11_3.Top = ctrl4.Top) And (triangle11_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle11_3") Then
                                triangle11_3.Enabled = True
                                triangle11_3.Top = triangle11_2.Top
                                triangle11_3.Left = triangle11_2.Left
                                triangle11_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a drop that snapped in pass 1 opens the exercise. A new calculseul form is created
        ' and shown each time, then its labels are filled.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign. Addition (1) keeps the pair in its written order,
            ' subtraction (2) and division (4) put the larger value first, and multiplication (3)
            ' picks the order at random.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first. Example: chiffre2d 3 and chiffre1g 5 take the Else
                ' branch and show 5 - 3. Equal values also take the Else branch, which gives the
                ' same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2, and each order appears about half the time.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' As with subtraction, the larger value is written first before the ":" sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' this tile's chiffre1d under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g 7 against chiffre1d 1 keeps 7 first and shows 7 - 1.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the neighbour below matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operands and in its result box. The box
            ' is disabled so no answer can be typed there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when row 1 is the only row; with at least one extra
            ' row it stays active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x"; for example, nombrechiffre 3 gives "3 x". Rows shown as "/" keep
            ' their labels, and row 1 always gets the prefix.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Pass 2 runs only when pass 1 did not snap. It mirrors pass 1 and tries to place this
        ' tile 30 pixels to the left of a placed even-indexed tile.
        If trg1 = 0 Then
            'SI DEPLACEMENT DROIT
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        ' This is the same candidate filter as pass 1: the tile must be disabled
                        ' and lie more than one triangle1_1 height above socle1.Top.
                        If (ctrl.Name = triangle) AndAlso ((ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height)) Then
                            ' Here the candidate's g side touches this tile, so the key ends in
                            ' "g" and colours 1 or 4 are accepted.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()

                            ' Example: a candidate at Left 200, Top 200 and a drop at Left 165,
                            ' Top 205 give 165 − 170 = −5 and 205 − 200 = 5, both inside the
                            ' window, so the tile snaps to Left 170, Top 200.
                            If ((((triangle11_3.Top - ctrl.Top) <= 10) And ((triangle11_3.Top - ctrl.Top) >= -10)) And (((triangle11_3.Left - (ctrl.Left - 30))) <= 10) And ((triangle11_3.Left - (ctrl.Left - 30)) >= -10)) Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre2g holds the right-hand tile's g-side number, which
                                    ' row 1 pairs with this tile's chiffre1d.
                                    chiffre2g = chiffreg
                                    triangle11_3.Top = ctrl.Top
                                    triangle11_3.Left = ctrl.Left - 30
                                    triangle11_3.Enabled = False
                                    trg2 = 1
                                    ' Within this method, only pass 2 sets gauche to 1.
                                    gauche = 1
                                Else
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: a placed tile exactly 30 pixels to the left on the same Top.
            ' Its d side must be colour 2 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: this tile snapped at Left 170 needs the neighbour
                                    ' at Left 140 and the same Top.
                                    If ((triangle11_3.Left - 30) = ctrl2.Left) And (triangle11_3.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour below is checked as in pass 1: same Left, Top 53 greater and h colour
            ' 3 or 4. A match sets trh2 and reuses chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If ((triangle11_3.Top + 53) = ctrl3.Top) And (triangle11_3.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'SI DEPLACEMENT HAUT
            For h = 1 To 61
                ' This repeats the overlap test from pass 1 against this tile's position after
                ' pass 2 may have moved it.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The tile's own name is excluded for the same reason as before:
                                ' once snapped, it is disabled at its own position.
                                If (triangle11_3.Top = ctrl4.Top) And (triangle11_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle11_3") Then
                                    triangle11_3.Enabled = True
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    triangle11_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Pass 2's exercise pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g
            ' in row 2 and chiffre4h with chiffre1b in row 3, following the same operation rules
            ' as pass 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 4 against chiffre1d 1 keeps 4 first and shows 4 - 1.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 appears only when the left-hand neighbour matched (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 appears only when the neighbour below matched (trh2).
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' "/" placeholders and disabled boxes follow pass 1's rules, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The " x" prefixes for rows 2 and 3 depend on trd2 and trh2, as in pass 1.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Pass 3 runs only when neither side pass snapped. It tries to place this tile 53 pixels
        ' above a placed even-indexed tile, so that tile's h side meets this tile's chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) AndAlso ((ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height)) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            couleur_triangle()

                            ' The window is ±10 pixels around Top = candidate Top − 53, with the
                            ' same Left. Example: a candidate at Top 300 and a drop at Top 250
                            ' give 250 − 300 + 53 = 3, inside the window, so the tile snaps to Top
                            ' 247.
                            If ((((triangle11_3.Top - ctrl.Top + 53) <= 10) And ((triangle11_3.Top - ctrl.Top + 53) >= -10)) And (((triangle11_3.Left - ctrl.Left)) <= 10) And ((triangle11_3.Left - ctrl.Left) >= -10)) Then
                                ' The candidate's h side accepts only colours 3 or 4; any other
                                ' code returns the tile without re-checking the other sides.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    triangle11_3.Top = ctrl.Top - 53
                                    triangle11_3.Left = ctrl.Left
                                    triangle11_3.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile now above a placed tile, a placed tile exactly 30 pixels to its left
            ' is checked on its d side (colour 2 or 4), and its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle11_3.Left - 30) = ctrl2.Left) And (triangle11_3.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed tile exactly 30 pixels to the right is checked on its g side, and only
            ' colour 1 or 4 lets the drop stand.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle11_3.Left + 30) = ctrl3.Left) And (triangle11_3.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'SI DEPLACEMENT HAUT
            For h = 1 To 61
                ' The overlap test is repeated once more for the position chosen by pass 3.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle11_3.Top = ctrl4.Top) And (triangle11_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle11_3") Then
                                    triangle11_3.Enabled = True
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    triangle11_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Pass 3's exercise pairs chiffre2h from the tile below with chiffre1b in row 1 and
            ' chiffre3d with chiffre1g in row 2.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h 9 against chiffre1b 8 keeps 9 first and shows 9 - 8.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 is filled when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' "/" placeholders and disabled boxes follow the same rules as the earlier passes,
                ' keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' When chiffremultiple is 1, the " x" prefixes are applied for pass 3 rows as in
                ' the earlier passes.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' A drop that snapped in any pass and was not cancelled raises compteurtriangle by one and
        ' shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No pass snapped, so the tile goes back to triangle11_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_3.Top = triangle11_2.Top
            triangle11_3.Left = triangle11_2.Left
        End If

    End Sub
End Class
