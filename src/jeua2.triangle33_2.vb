' Handles the release of the draggable tile triangle33_2 on Panel1. A right-button release swaps
' it for triangle33_3; any other release tries to snap it next to an already placed (disabled)
' odd-numbered tile. Three anchor placements are tried in order: to the right of an anchor, to its
' left, then 53 px below it. For an accepted anchor, the two other exactly adjacent placed tiles
' are also checked. Each check builds a "coul…" key from the neighbour's name, calls
' couleur_triangle and chiffrage, and reads couleur and chiffred/chiffreg/chiffreb afterwards. A
' colour mismatch or an even tile already on the same spot sends the tile back to triangle33_1's
' position and ends the handler; a successful snap opens a calculseul exercise and bumps
' compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is compared with 1 and 2 only. Any other value, such as a middle-button release,
    ''' skips both tests and still runs the whole placement logic below.
    ''' </summary>
    Private Sub triangle33_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_2.MouseUpEvent
        ' Right button: triangle33_3 is shown and brought to the front in place of this tile. The
        ' rest of the handler does not run for triangle33_2.
        If e.button = 2 Then
            triangle33_2.Visible = False
            triangle33_3.Visible = True
            triangle33_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; the placement logic that follows runs for every
        ' button other than 2.
        If e.button = 1 Then _mouseDown = False
        ' These flags are not local to the handler, so they are cleared on every release;
        ' otherwise a match from an earlier drop would leak into this one. trg1/trg2/trg3 record
        ' which anchor orientation matched; trd and trh record the two extra neighbours for that
        ' orientation.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own three values. Across all three orientations, chiffre1g is
        ' always paired with the value of the tile 30 px to its left, chiffre1d with the tile 30
        ' px to its right, and chiffre1h with the tile 53 px above it.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 9
        ' First orientation: the tile sits 30 px right of an anchor. Only indices 1, 3 and 5 are
        ' built, so triangle33_2 and every even-numbered tile are never taken as anchors. Each
        ' name is matched against every Panel1 control because tiles are addressed only by name.
        ' That gives 61 × 3 names, each scanned over the whole panel.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The height gate applies only
                        ' to the anchor searches. For example, with socle1.Top = 500 and
                        ' triangle1_1.Height = 53, an anchor is considered only while
                        ' triangle33_2.Top is below 447.
                        If ctrl.enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix and
                            ' keeps up to 12 characters of the suffix. For example, "triangle12_3"
                            ' gives "12_3", so couleur1 becomes "coul12_3d". The trailing letter
                            ' selects which edge of the neighbour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so the key in couleur1 must
                            ' be set before it.
                            couleur_triangle()
                            ' This is a ±10 px snap window around the spot 30 px right of the
                            ' anchor. For example, with the anchor at Left 100 and Top 200, a drop
                            ' at Left 137 and Top 195 gives dx = 137 − 130 = 7 and dy = −5, which
                            ' is accepted.
                            If triangle33_2.Top - ctrl.Top <= 10 And _
                               triangle33_2.Top - ctrl.Top >= -10 And _
                               triangle33_2.Left - (ctrl.Left + 30) <= 10 And _
                               triangle33_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a "d" edge, only codes 2 and 4 are accepted. The loops keep
                                ' scanning after a match, so any later anchor is measured against
                                ' the snapped position; a later accepted anchor overwrites
                                ' chiffre2d, and a later mismatching one sends the tile back.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre holds the same key as couleur1. chiffred is read
                                    ' immediately after chiffrage returns.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps exactly onto the grid spot. That is why the
                                    ' neighbour checks below can use exact equality instead of a
                                    ' window.
                                    triangle33_2.Top = ctrl.Top
                                    triangle33_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. This is the state every
                                    ' search here looks for, so later drops of other tiles can
                                    ' treat triangle33_2 as a neighbour or an occupant.
                                    triangle33_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile goes back to triangle33_1's
                                    ' current position. Exit Sub skips the exercise form and the
                                    ' counter. This branch leaves Enabled as it is.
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
        ' This runs only after a snap, so it tests the exact spot 30 px to the right and has no
        ' height gate.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: after snapping at Left 130, a placed tile at Left 160
                                ' on the same Top is the right-hand neighbour, and its "g" edge is
                                ' looked up.
                                If triangle33_2.Left + 30 = ctrl2.Left And _
                                   triangle33_2.Top = ctrl2.Top Then
                                    ' For a "g" edge, codes 3 and 4 are accepted. On a mismatch
                                    ' the tile is re-enabled as well as moved back, undoing the
                                    ' disable done at the snap.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second line of
                                        ' the exercise.
                                        chiffre3g = chiffreg
                                        trd1 = 1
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
        ' Third check for this orientation: the placed tile exactly 53 px above, read through its
        ' "b" edge.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a snapped Top of 253 and Left of 130 matches a placed
                                ' tile at Top 200 and Left 130.
                                If triangle33_2.Top - 53 = ctrl3.Top And _
                                   triangle33_2.Left = ctrl3.Left Then
                                    ' For a "b" edge, codes 1 and 4 are accepted. Code 4 is
                                    ' accepted by every edge type in this handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h in the third line of
                                        ' the exercise.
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
        ' This occupancy check covers even-numbered tiles and runs whether or not an anchor
        ' matched. Without a snap it fires only if the drop lands exactly on an even tile's
        ' position. Any hit undoes the placement before the form or the counter is reached.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' triangle33_2 belongs to the even set (33, 2) and is itself disabled
                            ' at this exact spot after a snap, so it is excluded by name;
                            ' otherwise every snap would count as a collision with itself.
                            If triangle33_2.Top = ctrl4.Top And _
                            triangle33_2.Left = ctrl4.Left And _
                            ctrl4.name <> "triangle33_2" Then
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
        ' The exercise is built only when the first orientation matched. Its three lines follow
        ' the three checks above: the anchor, the right-hand neighbour and the tile above.
        If trg1 = 1 Then
            ' A new calculseul form is created on every successful drop and shown before its
            ' fields are filled.
            Dim calculs As New calculseul
            calculs.Show()
            ' operation selects the sign; values 1 to 4 are handled. Any other value leaves
            ' chiffre1, chiffre2 and signe1 as calculseul sets them.
            If operation = 1 Then
                calculs.chiffre1.Text = (chiffre2d)
                calculs.chiffre2.Text = (chiffre1g)
                calculs.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the difference shown is never
                ' negative. For example, chiffre2d = 4 with chiffre1g = 9 shows "9 - 4". Equal
                ' values take the Else branch, which prints the same text either way.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = (chiffre2d)
                    calculs.chiffre2.Text = (chiffre1g)
                Else
                    calculs.chiffre1.Text = (chiffre1g)
                    calculs.chiffre2.Text = (chiffre2d)
                End If
                calculs.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer, so the operand order differs
                ' between drops.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2. For
                ' example, Rnd = 0.7 gives 2.4, then 2, and chiffre1g goes first. Only the order
                ' changes, not the product.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculs.chiffre1.Text = (chiffre2d)
                    calculs.chiffre2.Text = (chiffre1g)
                Else
                    calculs.chiffre1.Text = (chiffre1g)
                    calculs.chiffre2.Text = (chiffre2d)
                End If
                calculs.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = (chiffre2d)
                    calculs.chiffre2.Text = (chiffre1g)
                Else
                    calculs.chiffre1.Text = (chiffre1g)
                    calculs.chiffre2.Text = (chiffre2d)
                End If
                calculs.signe1.Text = ":"
            End If
            ' The second line is filled only when the right-hand neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre3.Text = (chiffre3g)
                    calculs.chiffre4.Text = (chiffre1d)
                    calculs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = (chiffre3g)
                        calculs.chiffre4.Text = (chiffre1d)
                    Else
                        calculs.chiffre3.Text = (chiffre1d)
                        calculs.chiffre4.Text = (chiffre3g)
                    End If
                    calculs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculs.chiffre3.Text = (chiffre3g)
                        calculs.chiffre4.Text = (chiffre1d)
                    Else
                        calculs.chiffre3.Text = (chiffre1d)
                        calculs.chiffre4.Text = (chiffre3g)
                    End If
                    calculs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = (chiffre3g)
                        calculs.chiffre4.Text = (chiffre1d)
                    Else
                        calculs.chiffre3.Text = (chiffre1d)
                        calculs.chiffre4.Text = (chiffre3g)
                    End If
                    calculs.signe2.Text = ":"
                End If
            End If

            ' The third line is filled only when the tile above matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre5.Text = (chiffre4b)
                    calculs.chiffre6.Text = (chiffre1h)
                    calculs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = (chiffre4b)
                        calculs.chiffre6.Text = (chiffre1h)
                    Else
                        calculs.chiffre5.Text = (chiffre1h)
                        calculs.chiffre6.Text = (chiffre4b)
                    End If
                    calculs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculs.chiffre5.Text = (chiffre4b)
                        calculs.chiffre6.Text = (chiffre1h)
                    Else
                        calculs.chiffre5.Text = (chiffre1h)
                        calculs.chiffre6.Text = (chiffre4b)
                    End If
                    calculs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = (chiffre4b)
                        calculs.chiffre6.Text = (chiffre1h)
                    Else
                        calculs.chiffre5.Text = (chiffre1h)
                        calculs.chiffre6.Text = (chiffre4b)
                    End If
                    calculs.signe3.Text = ":"
                End If
            End If
            ' Without a right-hand neighbour, the second line is shown as "/" and its answer box
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculs.chiffre3.Text = "/"
                calculs.chiffre4.Text = "/"
                calculs.resultat2.Text = "/"
                calculs.resultat2.Enabled = False
            End If

            ' The same placeholder rule applies to the third line when no tile above matched.
            If trh1 = 0 Then
                calculs.chiffre5.Text = "/"
                calculs.chiffre6.Text = "/"
                calculs.resultat3.Text = "/"
                calculs.resultat3.Enabled = False
            End If

            ' With only the anchor line present, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand gets the prefix nombrechiffre
            ' followed by " x". m1 and m2 always get it; the other pairs get it only for lines
            ' that matched.
            If chiffremultiple = 1 Then
                calculs.m1.Text = (nombrechiffre) & " x"
                calculs.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    calculs.m3.Text = (nombrechiffre) & " x"
                    calculs.m4.Text = (nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calculs.m5.Text = (nombrechiffre) & " x"
                    calculs.m6.Text = (nombrechiffre) & " x"
                End If
            End If
        End If
        ' Second orientation: the tile sits 30 px left of an anchor. It is tried only when the
        ' first orientation found nothing.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same placed-tile test and height gate as the first anchor search
                            ' apply here.
                            If ctrl.enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is to the right of the tile, so its "g" edge is
                                ' looked up.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is a ±10 px window around the spot 30 px left of the
                                ' anchor. For example, with the anchor at Left 100 the target is
                                ' 70; a drop at Left 64 gives dx = −6, which is accepted.
                                If triangle33_2.Top - ctrl.Top <= 10 And _
                                   triangle33_2.Top - ctrl.Top >= -10 And _
                                   triangle33_2.Left - (ctrl.Left - 30) <= 10 And _
                                   triangle33_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 3 and 4 are accepted for a "g" edge. gauche is set to
                                    ' 1 only in this orientation.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d, since the anchor
                                        ' lies to the right of the tile.
                                        chiffre2g = chiffreg
                                        triangle33_2.Top = ctrl.Top
                                        triangle33_2.Left = ctrl.Left - 30
                                        triangle33_2.Enabled = False
                                        trg2 = 1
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
            ' This checks the placed tile exactly 30 px to the left of the snapped tile, through
            ' its "d" edge.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a snapped Left of 70 matches a placed tile at Left
                                    ' 40 on the same Top.
                                    If triangle33_2.Left - 30 = ctrl2.Left And _
                                       triangle33_2.Top = ctrl2.Top Then
                                        ' For a "d" edge, codes 2 and 4 are accepted. A mismatch
                                        ' re-enables the tile and sends it back.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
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
            ' This checks the tile exactly 53 px above, the same test as in the first orientation.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle33_2.Top - 53 = ctrl3.Top And _
                                       triangle33_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' The first and second orientations both store the
                                            ' value of the tile above in chiffre4b.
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
            ' The even-tile occupancy check is repeated for the second orientation, with the same
            ' self-exclusion by name.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle33_2.Top = ctrl4.Top And _
                               triangle33_2.Left = ctrl4.Left And _
                               ctrl4.name <> "triangle33_2" Then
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
            ' The exercise for the second orientation has three pairs: the anchor's chiffre2g with
            ' chiffre1d, the left neighbour's chiffre3d with chiffre1g, and the tile above's
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculs As New calculseul
                calculs.Show()
                If operation = 1 Then
                    calculs.chiffre1.Text = (chiffre2g)
                    calculs.chiffre2.Text = (chiffre1d)
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction; ties take the Else branch.
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = (chiffre2g)
                        calculs.chiffre2.Text = (chiffre1d)
                    Else
                        calculs.chiffre1.Text = (chiffre1d)
                        calculs.chiffre2.Text = (chiffre2g)
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Operand order is randomized as 1 or 2, as in the first orientation.
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculs.chiffre1.Text = (chiffre2g)
                        calculs.chiffre2.Text = (chiffre1d)
                    Else
                        calculs.chiffre1.Text = (chiffre1d)
                        calculs.chiffre2.Text = (chiffre2g)
                    End If
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division orders the operands the same way as subtraction.
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = (chiffre2g)
                        calculs.chiffre2.Text = (chiffre1d)
                    Else
                        calculs.chiffre1.Text = (chiffre1d)
                        calculs.chiffre2.Text = (chiffre2g)
                    End If
                    calculs.signe1.Text = ":"
                End If
                ' The second line is filled only when the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre3.Text = (chiffre3d)
                        calculs.chiffre4.Text = (chiffre1g)
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = (chiffre3d)
                            calculs.chiffre4.Text = (chiffre1g)
                        Else
                            calculs.chiffre3.Text = (chiffre1g)
                            calculs.chiffre4.Text = (chiffre3d)
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculs.chiffre3.Text = (chiffre3d)
                            calculs.chiffre4.Text = (chiffre1g)
                        Else
                            calculs.chiffre3.Text = (chiffre1g)
                            calculs.chiffre4.Text = (chiffre3d)
                        End If
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = (chiffre3d)
                            calculs.chiffre4.Text = (chiffre1g)
                        Else
                            calculs.chiffre3.Text = (chiffre1g)
                            calculs.chiffre4.Text = (chiffre3d)
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If
                ' The third line is filled only when the tile above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre5.Text = (chiffre4b)
                        calculs.chiffre6.Text = (chiffre1h)
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = (chiffre4b)
                            calculs.chiffre6.Text = (chiffre1h)
                        Else
                            calculs.chiffre5.Text = (chiffre1h)
                            calculs.chiffre6.Text = (chiffre4b)
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculs.chiffre5.Text = (chiffre4b)
                            calculs.chiffre6.Text = (chiffre1h)
                        Else
                            calculs.chiffre5.Text = (chiffre1h)
                            calculs.chiffre6.Text = (chiffre4b)
                        End If
                        calculs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = (chiffre4b)
                            calculs.chiffre6.Text = (chiffre1h)
                        Else
                            calculs.chiffre5.Text = (chiffre1h)
                            calculs.chiffre6.Text = (chiffre4b)
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If

                ' Lines without a matching neighbour show "/" and their answer boxes are disabled.
                If trd2 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If

                ' With only the anchor line present, the total is also disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If

                ' Prefixes follow the same rule as the first orientation, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = (nombrechiffre) & " x"
                    calculs.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calculs.m3.Text = (nombrechiffre) & " x"
                        calculs.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calculs.m5.Text = (nombrechiffre) & " x"
                        calculs.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' Third orientation: the tile sits 53 px below an anchor. It is tried only when neither
        ' side placement matched.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is above the tile, so its "b" edge is looked up.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' This is a ±10 px window around the spot 53 px below the anchor.
                                ' For example, with the anchor at Top 200, a drop at Top 260 gives
                                ' 260 − 200 − 53 = 7, which is accepted if Left is also within 10.
                                If triangle33_2.Top - ctrl.Top - 53 <= 10 And _
                                   triangle33_2.Top - ctrl.Top - 53 >= -10 And _
                                   triangle33_2.Left - ctrl.Left <= 10 And _
                                   triangle33_2.Left - ctrl.Left >= -10 Then
                                    ' For a "b" edge, codes 1 and 4 are accepted. On a match the
                                    ' tile snaps to ctrl.Top + 53 with the anchor's Left.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h, since the anchor
                                        ' lies above the tile.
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
            ' This checks the placed tile exactly 30 px to the left, through its "d" edge.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_2.Left - 30 = ctrl2.Left And _
                                       triangle33_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with the second orientation;
                                            ' only one orientation runs per release.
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
            ' In this orientation trh3 and the third exercise line record the right-hand
            ' neighbour, 30 px away through its "g" edge, not a tile above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Example: a snapped Left of 100 matches a placed tile at Left
                                    ' 130 on the same Top.
                                    If triangle33_2.Left + 30 = ctrl3.Left And _
                                       triangle33_2.Top = ctrl3.Top Then
                                        ' Codes 3 and 4 are accepted. A mismatch re-enables the
                                        ' tile and sends it back.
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
            ' The even-tile occupancy check is repeated for the third orientation.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle33_2.Top = ctrl4.Top And _
                                   triangle33_2.Left = ctrl4.Left And _
                                   ctrl4.name <> "triangle33_2" Then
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

            ' The exercise for the third orientation has three pairs: chiffre2b with chiffre1h,
            ' chiffre3d with chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculs As New calculseul
                calculs.Show()
                If operation = 1 Then
                    calculs.chiffre1.Text = (chiffre2b)
                    calculs.chiffre2.Text = (chiffre1h)
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction; ties take the Else branch.
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = (chiffre2b)
                        calculs.chiffre2.Text = (chiffre1h)
                    Else
                        calculs.chiffre1.Text = (chiffre1h)
                        calculs.chiffre2.Text = (chiffre2b)
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Operand order is randomized as 1 or 2 for multiplication.
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculs.chiffre1.Text = (chiffre2b)
                        calculs.chiffre2.Text = (chiffre1h)
                    Else
                        calculs.chiffre1.Text = (chiffre1h)
                        calculs.chiffre2.Text = (chiffre2b)
                    End If
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = (chiffre2b)
                        calculs.chiffre2.Text = (chiffre1h)
                    Else
                        calculs.chiffre1.Text = (chiffre1h)
                        calculs.chiffre2.Text = (chiffre2b)
                    End If
                    calculs.signe1.Text = ":"
                End If
                ' The second line is filled only when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre3.Text = (chiffre3d)
                        calculs.chiffre4.Text = (chiffre1g)
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = (chiffre3d)
                            calculs.chiffre4.Text = (chiffre1g)
                        Else
                            calculs.chiffre3.Text = (chiffre1g)
                            calculs.chiffre4.Text = (chiffre3d)
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculs.chiffre3.Text = (chiffre3d)
                            calculs.chiffre4.Text = (chiffre1g)
                        Else
                            calculs.chiffre3.Text = (chiffre1g)
                            calculs.chiffre4.Text = (chiffre3d)
                        End If
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = (chiffre3d)
                            calculs.chiffre4.Text = (chiffre1g)
                        Else
                            calculs.chiffre3.Text = (chiffre1g)
                            calculs.chiffre4.Text = (chiffre3d)
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If
                ' The third line is filled only when the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre5.Text = (chiffre4g)
                        calculs.chiffre6.Text = (chiffre1d)
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = (chiffre4g)
                            calculs.chiffre6.Text = (chiffre1d)
                        Else
                            calculs.chiffre5.Text = (chiffre1d)
                            calculs.chiffre6.Text = (chiffre4g)
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculs.chiffre5.Text = (chiffre4g)
                            calculs.chiffre6.Text = (chiffre1d)
                        Else
                            calculs.chiffre5.Text = (chiffre1d)
                            calculs.chiffre6.Text = (chiffre4g)
                        End If
                        calculs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = (chiffre4g)
                            calculs.chiffre6.Text = (chiffre1d)
                        Else
                            calculs.chiffre5.Text = (chiffre1d)
                            calculs.chiffre6.Text = (chiffre4g)
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If
                ' Missing lines are blanked and their answer boxes disabled, as in the other
                ' orientations.
                If trd3 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If

                ' If both extra lines are missing, the total is disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If

                ' Prefixes are keyed on trd3 and trh3 for this orientation.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = (nombrechiffre) & " x"
                    calculs.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calculs.m3.Text = (nombrechiffre) & " x"
                        calculs.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calculs.m5.Text = (nombrechiffre) & " x"
                        calculs.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' This is reached only if no Exit Sub fired. With no anchor matched, the tile goes back to
        ' triangle33_1's position and Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_2.Top = triangle33_1.Top
            triangle33_2.Left = triangle33_1.Left
        End If
        ' The counter rises by one per release that snapped the tile and passed every neighbour
        ' and occupancy check. compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
