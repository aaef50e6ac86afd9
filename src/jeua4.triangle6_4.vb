' Handles the release of a draggable triangle piece and tries to dock it against triangles already
' placed on the board in Panel1. It tries three ways in turn: just to the right of a placed
' triangle, just to its left, then just below it. For each side that touches another triangle it
' checks that the edge colours match, through couleur_triangle and the shared couleur field, and
' reads that edge's number through chiffrage. When the piece docks, a calculseul form opens with
' one arithmetic row for each pair of touching edges, using the sign that the shared operation
' field selects. A rejected drop sends the piece back to triangle6_1's position. The Enabled flag
' on each control marks whether that triangle is placed, and the handler relies on it throughout.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle6_4. The three docking modes are tried in
    ''' order, and each runs only if the earlier ones found no anchor. A wrong colour on any
    ''' touching edge ends the handler at once with the piece sent back to its start. The flags,
    ''' numbers and form fields it uses are shared members of the form, so their values persist
    ''' between releases.
    ''' </summary>
    Private Sub triangle6_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_4.MouseUpEvent

        ' The right button swaps this piece for triangle6_5. The handler leaves here, so the
        ' placement checks below do not run for triangle6_4.
        If e.button = 2 Then
            triangle6_4.Visible = False
            triangle6_5.Visible = True
            ' Raising triangle6_5 in the z-order keeps it drawn above the other overlapping
            ' pictures in Panel1.
            triangle6_5.BringToFront()
            Exit Sub
        End If

        ' Only button code 1 clears the drag flag. Any other code that gets past the check above
        ' still goes through the placement checks, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each mode has three flags: trg for the anchor found, trd for the second touching
        ' triangle and trh for the third. They are form fields, so every release must clear them,
        ' or a value left from an earlier drop would open the exercise form again.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers: 8 on the left (g), 8 on the right (d) and 5 on
        ' the third edge (h). Each one is paired in the exercise form with the facing number of
        ' the triangle it touches.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1h = 5


        ' First mode: look for a placed triangle that this piece can sit just to the right of.
        ' Only names ending in _1, _3 or _5 are scanned, so triangle6_4 itself is never a
        ' candidate. Each of the 183 names is looked up by walking all of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed. The height test allows docking only
                        ' when the piece is more than one triangle height above socle1. For
                        ' example, with socle1.Top at 500 and triangle1_1.Height at 53, the
                        ' piece's Top must be below 447.
                        If Not ctrl.Enabled And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d". The final letter names the anchor's
                            ' edge: d right, g left, b third. couleur_triangle receives the name
                            ' through couleur1, and its answer is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the piece must be within 10 pixels both ways of the
                            ' spot 30 pixels right of the anchor, on the same Top. For example,
                            ' with the anchor at Left 100 and Top 200, a drop at Left 137 and Top
                            ' 195 gives offsets of 7 and -5, so it docks.
                            If triangle6_4.Top - ctrl.Top <= 10 And triangle6_4.Top - ctrl.Top >= -10 And triangle6_4.Left - (ctrl.Left + 30) <= 10 And triangle6_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right edge accepts colour codes 3 and 4. Code 4 appears in the
                                ' accepting pair for every edge in this handler.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage receives the same edge name through chiffre. Its
                                    ' number is read at once from chiffred and copied into
                                    ' chiffre2d before a later call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what allows the
                                    ' exact-equality tests in the neighbour scans below to match.
                                    triangle6_4.Top = ctrl.Top
                                    triangle6_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state this handler tests for on every other triangle.
                                    triangle6_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour at the snap spot returns the piece and ends
                                    ' the handler, so the left and below modes are never tried for
                                    ' this drop.
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' Now that the piece is snapped, look for a placed triangle at exactly 30 pixels to its
        ' right on the same Top. That triangle's left edge (g) meets this piece's right edge.
        ' There is no tolerance here: only a triangle at exactly that offset matches, and if none
        ' does, trd1 stays 0.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle6_4.Left + 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then
                                    ' A left edge accepts codes 2 and 4. On a match, the
                                    ' neighbour's number goes into chiffre3g and trd1 turns on the
                                    ' second exercise row.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already snapped and disabled above, so a
                                        ' clash here has to re-enable it as well as move it back,
                                        ' or it would stay marked as placed at its start position.
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        triangle6_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third-edge check: a placed triangle whose Top is exactly 53 pixels above this piece and
        ' whose Left is equal to it. For example, a piece at Top 253 matches a triangle at Top 200
        ' with the same Left. This runs whether or not the right-hand neighbour was found.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle6_4.Top - 53 = ctrl3.Top And triangle6_4.Left = ctrl3.Left Then
                                    ' The b edge accepts codes 1 and 4. The number is stored in
                                    ' chiffre4b and trh1 turns on the third row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        triangle6_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard, run whether or not a mode matched. If a placed triangle with an even
        ' suffix, other than this one, already sits at exactly this Top and Left, the drop is
        ' undone. The name test is needed because triangle6_4 has an even suffix itself and is
        ' disabled once snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                triangle6_4.Enabled = True
                                triangle6_4.Top = triangle6_1.Top
                                triangle6_4.Left = triangle6_1.Left
                                triangle6_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One exercise form opens per docked drop. The form is shown first and its labels are then
        ' filled. The operation field picks the sign: 1 is '+', 2 is '-', 3 is 'x' and 4 is ':'.
        ' Any other value leaves the sign and the row-1 operands unset.
        If trg1 = 1 Then

            Dim newcalculseul As New calculseul
            newcalculseul.Show()
            ' Row 1 pairs the anchor's right number with this piece's left number. For example,
            ' with operation 1 and an anchor number of 3, the row reads 3 + 8.
            If operation = 1 Then
                newcalculseul.chiffre1.Text = chiffre2d
                newcalculseul.chiffre2.Text = chiffre1g
                newcalculseul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts first the value that compares greater with >. An anchor number
                ' of 9 gives 9 - 8, while an anchor number of 5 gives 8 - 5.
                If chiffre2d > chiffre1g Then
                    newcalculseul.chiffre1.Text = chiffre2d
                    newcalculseul.chiffre2.Text = chiffre1g
                Else
                    newcalculseul.chiffre1.Text = chiffre1g
                    newcalculseul.chiffre2.Text = chiffre2d
                End If

                newcalculseul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Since Rnd lies in [0, 1), Int(2 * Rnd() + 1) is always 1 or 2, so the order of
                ' the two factors is chosen at random. For example, Rnd 0.7 gives Int(2.4) = 2,
                ' which puts this piece's number first.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    newcalculseul.chiffre1.Text = chiffre2d
                    newcalculseul.chiffre2.Text = chiffre1g
                Else
                    newcalculseul.chiffre1.Text = chiffre1g
                    newcalculseul.chiffre2.Text = chiffre2d
                End If

                newcalculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    newcalculseul.chiffre1.Text = chiffre2d
                    newcalculseul.chiffre2.Text = chiffre1g
                Else
                    newcalculseul.chiffre1.Text = chiffre1g
                    newcalculseul.chiffre2.Text = chiffre2d
                End If

                newcalculseul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's left number (chiffre3g) with this piece's right
            ' number (chiffre1d, 8), following the same rules for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    newcalculseul.chiffre3.Text = chiffre3g
                    newcalculseul.chiffre4.Text = chiffre1d
                    newcalculseul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        newcalculseul.chiffre3.Text = chiffre3g
                        newcalculseul.chiffre4.Text = chiffre1d
                    Else
                        newcalculseul.chiffre3.Text = chiffre1d
                        newcalculseul.chiffre4.Text = chiffre3g
                    End If

                    newcalculseul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        newcalculseul.chiffre3.Text = chiffre3g
                        newcalculseul.chiffre4.Text = chiffre1d
                    Else
                        newcalculseul.chiffre3.Text = chiffre1d
                        newcalculseul.chiffre4.Text = chiffre3g

                    End If

                    newcalculseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        newcalculseul.chiffre3.Text = chiffre3g
                        newcalculseul.chiffre4.Text = chiffre1d
                    Else
                        newcalculseul.chiffre3.Text = chiffre1d
                        newcalculseul.chiffre4.Text = chiffre3g
                    End If

                    newcalculseul.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the b number of the triangle above (chiffre4b) with this piece's third
            ' number (chiffre1h, 5).
            If trh1 = 1 Then
                If operation = 1 Then
                    newcalculseul.chiffre5.Text = chiffre4b
                    newcalculseul.chiffre6.Text = chiffre1h
                    newcalculseul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        newcalculseul.chiffre5.Text = chiffre4b
                        newcalculseul.chiffre6.Text = chiffre1h
                    Else
                        newcalculseul.chiffre5.Text = chiffre1h
                        newcalculseul.chiffre6.Text = chiffre4b
                    End If


                    newcalculseul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        newcalculseul.chiffre5.Text = chiffre4b
                        newcalculseul.chiffre6.Text = chiffre1h
                    Else
                        newcalculseul.chiffre5.Text = chiffre1h
                        newcalculseul.chiffre6.Text = chiffre4b
                    End If

                    newcalculseul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        newcalculseul.chiffre5.Text = chiffre4b
                        newcalculseul.chiffre6.Text = chiffre1h
                    Else
                        newcalculseul.chiffre5.Text = chiffre1h
                        newcalculseul.chiffre6.Text = chiffre4b
                    End If

                    newcalculseul.signe3.Text = ":"

                End If
            End If

            ' A row with no matching neighbour shows '/' in both operands and in its result, and
            ' the result box is disabled so it takes no input.
            If trd1 = 0 Then
                newcalculseul.chiffre3.Text = "/"
                newcalculseul.chiffre4.Text = "/"
                newcalculseul.resultat2.Text = "/"
                newcalculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                newcalculseul.chiffre5.Text = "/"
                newcalculseul.chiffre6.Text = "/"
                newcalculseul.resultat3.Text = "/"
                newcalculseul.resultat3.Enabled = False
            End If

            ' When only row 1 is in use, the total box is blanked and disabled in the same way.
            If trd1 = 0 And trh1 = 0 Then
                newcalculseul.total.Text = "/"
                newcalculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a row in use gets nombrechiffre
            ' followed by " x". For example, a nombrechiffre of 3 shows "3 x". Rows marked '/'
            ' keep their labels.
            If chiffremultiple = 1 Then
                newcalculseul.m1.Text = nombrechiffre & " x"
                newcalculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    newcalculseul.m3.Text = nombrechiffre & " x"
                    newcalculseul.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    newcalculseul.m5.Text = nombrechiffre & " x"
                    newcalculseul.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' Second mode, tried only when the first found no anchor: the piece docks 30 pixels to the
        ' left of a placed triangle, so the anchor's left edge (g) meets this piece's right edge.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For an anchor at Left 100, the target Left is 70. Drops with a
                                ' Left from 60 to 80 and a Top within 10 of the anchor's Top are
                                ' snapped there.
                                If triangle6_4.Top - ctrl.Top <= 10 And triangle6_4.Top - ctrl.Top >= -10 And triangle6_4.Left - (ctrl.Left - 30) <= 10 And triangle6_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_4.Top = ctrl.Top
                                        triangle6_4.Left = ctrl.Left - 30
                                        triangle6_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode, and this handler never
                                        ' clears it.
                                        gauche = 1

                                    Else
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' Far-side neighbour: a placed triangle exactly 30 pixels further left, whose right
            ' edge (d, codes 3 or 4) meets this piece's left edge. Its number goes into chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle6_4.Left - 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same 53-pixel check above the piece as in the first mode, filling
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle6_4.Top - 53 = ctrl3.Top And triangle6_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap guard, now applied to the left-docked position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                    triangle6_4.Enabled = True
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    triangle6_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's left number (chiffre2g) with this piece's right number
            ' (chiffre1d). Row 2 pairs the left neighbour's right number (chiffre3d) with this
            ' piece's left number. Row 3 is built as in the first mode.
            If trg2 = 1 Then
                Dim newcalculseul As New calculseul
                newcalculseul.Show()
                If operation = 1 Then
                    newcalculseul.chiffre1.Text = chiffre2g
                    newcalculseul.chiffre2.Text = chiffre1d
                    newcalculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Greater value first, as in the first mode. An anchor number of 9 against 8
                    ' gives 9 - 8.
                    If chiffre2g > chiffre1d Then
                        newcalculseul.chiffre1.Text = chiffre2g
                        newcalculseul.chiffre2.Text = chiffre1d
                    Else
                        newcalculseul.chiffre1.Text = chiffre1d
                        newcalculseul.chiffre2.Text = chiffre2g
                    End If

                    newcalculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' A random factor order again, with mul being 1 or 2.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        newcalculseul.chiffre1.Text = chiffre2g
                        newcalculseul.chiffre2.Text = chiffre1d
                    Else
                        newcalculseul.chiffre1.Text = chiffre1d
                        newcalculseul.chiffre2.Text = chiffre2g
                    End If
                    newcalculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        newcalculseul.chiffre1.Text = chiffre2g
                        newcalculseul.chiffre2.Text = chiffre1d
                    Else
                        newcalculseul.chiffre1.Text = chiffre1d
                        newcalculseul.chiffre2.Text = chiffre2g
                    End If
                    newcalculseul.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the far-left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        newcalculseul.chiffre3.Text = chiffre3d
                        newcalculseul.chiffre4.Text = chiffre1g
                        newcalculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            newcalculseul.chiffre3.Text = chiffre3d
                            newcalculseul.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul.chiffre3.Text = chiffre1g
                            newcalculseul.chiffre4.Text = chiffre3d
                        End If

                        newcalculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            newcalculseul.chiffre3.Text = chiffre3d
                            newcalculseul.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul.chiffre3.Text = chiffre1g
                            newcalculseul.chiffre4.Text = chiffre3d
                        End If

                        newcalculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            newcalculseul.chiffre3.Text = chiffre3d
                            newcalculseul.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul.chiffre3.Text = chiffre1g
                            newcalculseul.chiffre4.Text = chiffre3d
                        End If

                        newcalculseul.signe2.Text = ":"
                    End If


                End If

                ' Row 3 is filled only when a triangle sat exactly 53 pixels above.
                If trh2 = 1 Then
                    If operation = 1 Then

                        newcalculseul.chiffre5.Text = chiffre4b
                        newcalculseul.chiffre6.Text = chiffre1h
                        newcalculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            newcalculseul.chiffre5.Text = chiffre4b
                            newcalculseul.chiffre6.Text = chiffre1h
                        Else
                            newcalculseul.chiffre5.Text = chiffre1h
                            newcalculseul.chiffre6.Text = chiffre4b
                        End If

                        newcalculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            newcalculseul.chiffre5.Text = chiffre4b
                            newcalculseul.chiffre6.Text = chiffre1h
                        Else
                            newcalculseul.chiffre5.Text = chiffre1h
                            newcalculseul.chiffre6.Text = chiffre4b
                        End If
                        newcalculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            newcalculseul.chiffre5.Text = chiffre4b
                            newcalculseul.chiffre6.Text = chiffre1h
                        Else
                            newcalculseul.chiffre5.Text = chiffre1h
                            newcalculseul.chiffre6.Text = chiffre4b

                        End If

                        newcalculseul.signe3.Text = ":"


                    End If
                End If


                ' Unused rows are shown as '/' and their result boxes are disabled, as in the
                ' first mode.
                If trd2 = 0 Then
                    newcalculseul.chiffre3.Text = "/"
                    newcalculseul.chiffre4.Text = "/"
                    newcalculseul.resultat2.Text = "/"
                    newcalculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    newcalculseul.chiffre5.Text = "/"
                    newcalculseul.chiffre6.Text = "/"
                    newcalculseul.resultat3.Text = "/"
                    newcalculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    newcalculseul.total.Text = "/"
                    newcalculseul.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied only to the rows in use.
                If chiffremultiple = 1 Then
                    newcalculseul.m1.Text = nombrechiffre & " x"
                    newcalculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        newcalculseul.m3.Text = nombrechiffre & " x"
                        newcalculseul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        newcalculseul.m5.Text = nombrechiffre & " x"
                        newcalculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Third mode, tried only when neither side dock matched: the piece docks below a placed
        ' triangle at the same Left, touching the anchor's b edge.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window: Top within 10 of the anchor's Top + 53, and Left within
                                ' 10 of the anchor's Left. For example, with the anchor at Top 200
                                ' and Left 100, a drop at Top 260 and Left 95 gives offsets of 7
                                ' and -5, so the piece snaps to Top 253 and Left 100.
                                If triangle6_4.Top - ctrl.Top - 53 <= 10 And triangle6_4.Top - ctrl.Top - 53 >= -10 And (triangle6_4.Left - ctrl.Left <= 10 And triangle6_4.Left - ctrl.Left >= -10) Then
                                    ' The b edge accepts codes 1 and 4. A rejection here returns
                                    ' the piece without changing Enabled, as in the other anchor
                                    ' scans.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle6_4.Top = ctrl.Top + 53
                                        triangle6_4.Left = ctrl.Left
                                        triangle6_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour 30 pixels to the left, whose d edge (codes 3 or 4) meets this piece.
            ' Its number goes into chiffre3d and is paired in row 2 with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle6_4.Left - 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Right neighbour 30 pixels to the right, whose g edge (codes 2 or 4) meets this
            ' piece. Its number goes into chiffre4g and is paired in row 3 with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle6_4.Left + 30 = ctrl3.Left And triangle6_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap guard for the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                    triangle6_4.Enabled = True
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    triangle6_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's b number with this piece's third number (5). In this mode,
            ' unlike the others, row 3 comes from a side neighbour rather than from a triangle
            ' above.
            If trg3 = 1 Then
                Dim newcalculseul As New calculseul
                newcalculseul.Show()
                If operation = 1 Then
                    newcalculseul.chiffre1.Text = chiffre2b
                    newcalculseul.chiffre2.Text = chiffre1h
                    newcalculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        newcalculseul.chiffre1.Text = chiffre2b
                        newcalculseul.chiffre2.Text = chiffre1h
                    Else
                        newcalculseul.chiffre1.Text = chiffre1h
                        newcalculseul.chiffre2.Text = chiffre2b
                    End If

                    newcalculseul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        newcalculseul.chiffre1.Text = chiffre2b
                        newcalculseul.chiffre2.Text = chiffre1h
                    Else
                        newcalculseul.chiffre1.Text = chiffre1h
                        newcalculseul.chiffre2.Text = chiffre2b
                    End If
                    newcalculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        newcalculseul.chiffre1.Text = chiffre2b
                        newcalculseul.chiffre2.Text = chiffre1h
                    Else
                        newcalculseul.chiffre1.Text = chiffre1h
                        newcalculseul.chiffre2.Text = chiffre2b
                    End If
                    newcalculseul.signe1.Text = ":"
                End If

                ' Row 2 is filled from the left neighbour, when one was found.
                If trd3 = 1 Then

                    If operation = 1 Then
                        newcalculseul.chiffre3.Text = chiffre3d
                        newcalculseul.chiffre4.Text = chiffre1g
                        newcalculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            newcalculseul.chiffre3.Text = chiffre3d
                            newcalculseul.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul.chiffre3.Text = chiffre1g
                            newcalculseul.chiffre4.Text = chiffre3d
                        End If

                        newcalculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            newcalculseul.chiffre3.Text = chiffre3d
                            newcalculseul.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul.chiffre3.Text = chiffre1g
                            newcalculseul.chiffre4.Text = chiffre3d
                        End If

                        newcalculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            newcalculseul.chiffre3.Text = chiffre3d
                            newcalculseul.chiffre4.Text = chiffre1g
                        Else
                            newcalculseul.chiffre3.Text = chiffre1g
                            newcalculseul.chiffre4.Text = chiffre3d
                        End If

                        newcalculseul.signe2.Text = ":"
                    End If


                End If

                ' Row 3 is filled from the right neighbour, when one was found.
                If trh3 = 1 Then


                    If operation = 1 Then

                        newcalculseul.chiffre5.Text = chiffre4g
                        newcalculseul.chiffre6.Text = chiffre1d
                        newcalculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            newcalculseul.chiffre5.Text = chiffre4g
                            newcalculseul.chiffre6.Text = chiffre1d
                        Else
                            newcalculseul.chiffre5.Text = chiffre1d
                            newcalculseul.chiffre6.Text = chiffre4g
                        End If

                        newcalculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            newcalculseul.chiffre5.Text = chiffre4g
                            newcalculseul.chiffre6.Text = chiffre1d
                        Else
                            newcalculseul.chiffre5.Text = chiffre1d
                            newcalculseul.chiffre6.Text = chiffre4g
                        End If
                        newcalculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            newcalculseul.chiffre5.Text = chiffre4g
                            newcalculseul.chiffre6.Text = chiffre1d
                        Else
                            newcalculseul.chiffre5.Text = chiffre1d
                            newcalculseul.chiffre6.Text = chiffre4g

                        End If

                        newcalculseul.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are marked '/' and disabled, as in the other modes.
                If trd3 = 0 Then
                    newcalculseul.chiffre3.Text = "/"
                    newcalculseul.chiffre4.Text = "/"
                    newcalculseul.resultat2.Text = "/"
                    newcalculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    newcalculseul.chiffre5.Text = "/"
                    newcalculseul.chiffre6.Text = "/"
                    newcalculseul.resultat3.Text = "/"
                    newcalculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    newcalculseul.total.Text = "/"
                    newcalculseul.total.Enabled = False
                End If

                ' The prefix is added to the rows in use only.
                If chiffremultiple = 1 Then
                    newcalculseul.m1.Text = nombrechiffre & " x"
                    newcalculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        newcalculseul.m3.Text = nombrechiffre & " x"
                        newcalculseul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        newcalculseul.m5.Text = nombrechiffre & " x"
                        newcalculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' The flags are all 0 only when no anchor was within reach, because every colour or
        ' overlap rejection has already exited. The piece is returned and stays enabled, so it can
        ' be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_4.Top = triangle6_1.Top
            triangle6_4.Left = triangle6_1.Left
        End If

        ' Each drop that docks and passes every check adds one to compteurtriangle, and the new
        ' count is shown in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub


End Class
