' Handles the release of the draggable triangle tile triangle15_1: it tries to snap the tile next
' to a tile already placed on the board, looks for more placed neighbours around the new spot, and
' opens a calculseul form with one arithmetic pair per touching side. Three anchoring modes are
' tried in a fixed order: a placed tile on the left, then one on the right, then one directly
' below. The results pass through form fields: couleur_triangle is called with a tile-side name in
' couleur1 and couleur is read back; chiffrage is called with the same name in chiffre and
' chiffred, chiffreg or chiffreh is read back. Flags trg, trd and trh record which tests matched.
' Any rejected join puts the tile back on triangle15_2's position and leaves the handler before
' the counter or form is touched.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle15_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_1.MouseUpEvent
        ' A right click hides this tile and shows triangle15_2 in its place. The snap checks below
        ' do not run after a right release.
        If e.button = 2 Then
            triangle15_1.Visible = False
            triangle15_2.Visible = True
            ' BringToFront draws triangle15_2 above any sibling controls that overlap it.
            triangle15_2.BringToFront()
            Exit Sub
        End If
        ' Every button except the right one goes on to the snap checks below. Only the left button
        ' clears _mouseDown, so a release with another button keeps the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are form fields, so they are cleared on every release. trg1, trg2 and
        ' trg3 record which anchoring mode snapped the tile. trd and trh record the extra
        ' horizontal and lower neighbours found after that snap. The final counter step reads the
        ' trg flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge values of this tile. chiffre1g (4) is paired with a left neighbour's d value,
        ' chiffre1d (5) with a right neighbour's g value, and chiffre1b (4) with an h value from a
        ' tile below or above. They become the second operand of each row in the calculseul form.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1b = 4
        ' The nested loops build the 183 names triangle1_2 through triangle61_6, taking only the
        ' even suffixes 2, 4 and 6. For each name they walk every control in Panel1, so a name
        ' with no matching control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only placed tiles can anchor the drop, meaning disabled ones whose Top
                        ' lies above socle1.Top minus one tile height. Tiles lower than that are
                        ' ignored even when they are disabled.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the eight letters of "triangle", and
                            ' length 12 keeps any suffix whole. For example, triangle7_4 becomes
                            ' coul7_4d. couleur_triangle must run after couleur1 is set and before
                            ' couleur is tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' The drop is accepted within 10 px on both axes of the slot 30 px to
                            ' the right of the candidate. With the candidate at Left 200, Top 100,
                            ' a drop at Left 236, Top 95 gives offsets 6 and -5. That passes, and
                            ' the tile is snapped to Left 230, Top 100.
                            If triangle15_1.Top - ctrl.Top <= 10 And triangle15_1.Top - ctrl.Top >= -10 And triangle15_1.Left - (ctrl.Left + 30) <= 10 And triangle15_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 allows a join on the candidate's d side. Any
                                ' other value is treated as a mismatch: the handler returns the
                                ' tile and exits, so no form opens and the counter is unchanged.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads the same side name from chiffre. Its result
                                    ' is taken from chiffred and stored as chiffre2d, which
                                    ' becomes the row 1 operand set against chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters, because every later
                                    ' neighbour and overlap test uses exact coordinate equality.
                                    triangle15_1.Top = ctrl.Top
                                    triangle15_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. This is the same test
                                    ' the scans here use to recognise occupied tiles. The loop
                                    ' keeps going after a snap, so later candidates are compared
                                    ' with the snapped position.
                                    triangle15_1.Enabled = False


                                    trg1 = 1
                                Else
                                    ' Rejection puts the tile back on triangle15_2's position and
                                    ' leaves before the overlap check, the form and the counter.
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' The neighbour search runs only after a snap, because its exact-equality tests rely on
        ' the snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' The same 183 even-suffixed names are scanned again. Unlike the anchor scan,
                    ' there is no socle1 height limit here.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix asks couleur_triangle about the left side of the
                                ' candidate, which faces this tile's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This matches a placed tile exactly 30 px to the right on the
                                ' same row. For example, this tile snapped at Left 230, Top 100
                                ' matches a neighbour at Left 260, Top 100.
                                If triangle15_1.Left + 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                    ' couleur 3 or 4 accepts the join. The neighbour's g value
                                    ' goes to chiffre3g, which is paired with chiffre1d in row 2.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the tile, so sending it back
                                        ' also re-enables it, which lets it be dragged again.
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        triangle15_1.Enabled = True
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
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    ' A third scan of the even-suffixed names looks for a tile below, using each
                    ' candidate's h side.
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The tile below sits 53 px lower (30 + 23) at the same Left. This
                                ' tile snapped at Top 100 matches a neighbour at Top 153.
                                If triangle15_1.Top + (30 + 23) = ctrl3.Top And triangle15_1.Left = ctrl3.Left Then
                                    ' couleur 2 or 4 accepts the lower join. The neighbour's h
                                    ' value goes to chiffre4h, which is paired with chiffre1b in
                                    ' row 3.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        triangle15_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' This overlap check covers the odd-suffixed names _1, _3 and _5. If another placed tile
        ' already sits at exactly this tile's position, the drop is undone. It also runs when
        ' nothing snapped, and then it compares the raw drop point.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle15_1 is itself odd-suffixed and is disabled once snapped, so
                            ' the name test stops it from matching itself.
                            If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                ' Enabled is set both before and after the move, so the tile
                                ' leaves this path enabled and can be dragged again.
                                triangle15_1.Enabled = True
                                triangle15_1.Top = triangle15_2.Top
                                triangle15_1.Left = triangle15_2.Left
                                triangle15_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' Reaching this point with trg1 set means the snap, the neighbour checks and the overlap
        ' check all passed.
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful drop, and its fields
            ' are filled after Show. Row 1 always holds the anchoring pair, row 2 the trd1 pair
            ' and row 3 the trh1 pair.
            Dim calcul = New calculseul()
            calcul.Show()

            ' operation selects the sign and the operand order. A value outside 1 to 4 leaves this
            ' row's operands and sign untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The operand that compares greater goes first. For example, chiffre2d 3 and
                ' chiffre1g 4 are shown as 4 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. With Rnd 0.7 it is Int(2.4), which is 2, and chiffre1g is shown first. The
                ' x row therefore gets a random operand order.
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
                ' The ':' row uses the same greater-first order as the '-' row.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If
            ' Row 2 shows the right neighbour's chiffre3g against chiffre1d, with the same
            ' per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows 1 and 2 can come out in
                    ' different orders.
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
            ' Row 3 shows the lower neighbour's chiffre4h against chiffre1b.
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
            ' A row with no neighbour shows '/' in both operands and in its result box. The box is
            ' disabled, so only rows with real pairs can be answered.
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
            ' With only the anchoring pair there are no extra rows to total, so the total box is
            ' shown as '/' and disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label of a filled row gets the text
            ' nombrechiffre followed by " x". Rows 2 and 3 get these labels only when their
            ' neighbour was found.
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

        ' The second anchoring mode runs only if the first did not snap. Here the tile is dropped
        ' to the left of a placed tile, joining this tile's chiffre1d to the candidate's g value.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The suffix is g because the candidate's left side faces this
                                ' tile's right edge in this mode.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' The target slot is 30 px left of the candidate. With the
                                ' candidate at Left 200, Top 100, a drop at Left 165, Top 108 has
                                ' offsets -5 and 8. That passes, and the tile is snapped to Left
                                ' 170, Top 100.
                                If triangle15_1.Top - ctrl.Top <= 10 And triangle15_1.Top - ctrl.Top >= -10 And triangle15_1.Left - (ctrl.Left - 30) <= 10 And triangle15_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' couleur 3 or 4 allows the join on the g side. The value read
                                    ' from chiffreg becomes chiffre2g for row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_1.Top = ctrl.Top
                                        triangle15_1.Left = ctrl.Left - 30
                                        triangle15_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' This looks for a placed tile exactly 30 px to the left on the same row. Its d value,
            ' allowed by couleur 1 or 4, becomes chiffre3d and is paired with chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_1.Left - 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the same lower-neighbour test as in the first mode, using the tile's newly
            ' snapped position and filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle15_1.Top + (30 + 23) = ctrl3.Top And triangle15_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The overlap check runs again for this mode, because this snap may have moved the
            ' tile onto an occupied spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                    triangle15_1.Enabled = True
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left
                                    triangle15_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The form for the second mode is built the same way as in the first mode, but with
            ' the anchor on the other side.
            If trg2 = 1 Then

                Dim calcul = New calculseul()
                calcul.Show()

                ' Row 1 pairs the anchor's chiffre2g with chiffre1d.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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

                ' Row 2, when trd2 is set, pairs the left neighbour's chiffre3d with chiffre1g.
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
                ' Row 3, when trh2 is set, pairs chiffre4h with chiffre1b.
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
                ' Missing neighbours blank and disable their rows here as in the first mode, with
                ' the total disabled when both are missing.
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

                ' The nombrechiffre labels follow the same rule as in the first mode, keyed on
                ' trd2 and trh2.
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

        ' The third anchoring mode runs only when neither side mode snapped. The tile is placed
        ' directly above a placed tile, joining chiffre1b to the candidate's h value.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Adding 53 to Top - ctrl.Top measures the distance from the slot
                                ' 53 px above the candidate. With the candidate at Top 200, Left
                                ' 100, a drop at Top 150, Left 104 gives 3 and 4. That passes, and
                                ' the tile is snapped to Top 147, Left 100.
                                If triangle15_1.Top - ctrl.Top + (30 + 23) <= 10 And triangle15_1.Top - ctrl.Top + (30 + 23) >= -10 And triangle15_1.Left - ctrl.Left <= 10 And triangle15_1.Left - ctrl.Left >= -10 Then
                                    ' couleur 2 or 4 allows the join on the h side. The value read
                                    ' from chiffreh becomes chiffre2h for row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle15_1.Top = ctrl.Top - (30 + 23)
                                        triangle15_1.Left = ctrl.Left

                                        triangle15_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After this snap, a left neighbour is searched first. Its d value, allowed by couleur
            ' 1 or 4, fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_1.Left - 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' A right neighbour is searched next. Its g value, allowed by couleur 3 or 4, fills
            ' chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' This is the exact slot 30 px to the right on the same row as
                                    ' the snapped tile.
                                    If triangle15_1.Left + 30 = ctrl3.Left And triangle15_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs once more against the position this third mode snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                    triangle15_1.Enabled = True
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left
                                    triangle15_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The form for the third mode puts chiffre2h against chiffre1b in row 1.
            If trg3 = 1 Then

                Dim calcul = New calculseul()
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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

                ' When trd3 is set, row 2 shows chiffre3d against chiffre1g, whichever side set
                ' the flag.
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
                ' Row 3 is filled only when trh3 is 1. This mode never searches for a tile below,
                ' so here trh3 keeps the 0 set at the top of the handler.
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
                ' The '/' rows and the total box follow trd3 and trh3, using the same rules as the
                ' other two modes.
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

                ' The nombrechiffre labels follow the same rule again, keyed on trd3 and trh3.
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
        ' Only a drop that snapped and passed every rejection check gets here, so compteurtriangle
        ' counts placed tiles. The new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A release that matched no placed tile, and overlapped none, sends the tile back to
        ' triangle15_2's position. It is still enabled, because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_1.Top = triangle15_2.Top
            triangle15_1.Left = triangle15_2.Left
        End If
    End Sub

End Class
