' Handles the release of one draggable triangle piece on a board. It tries to snap the piece next
' to a piece already placed, checks the colour codes on the edges that touch, and on success opens
' a calculseul form with up to three arithmetic rows. Each row pairs a neighbour's edge number
' with this piece's own edge number. Up to three placements are tried in turn: anchor on the left,
' anchor on the right, anchor above. Each one scans Panel1 for disabled controls named
' triangle{1..61}_{col}, and only the first anchor that snaps goes on to look for more neighbours
' and fill a form. couleur_triangle and chiffrage pass data through shared fields
' (couleur1→couleur, chiffre→chiffreg/chiffred/chiffreb), so each call must be preceded by setting
' its input field. Any rejected contact sends the piece back to triangle53_1's position and leaves
' the handler.
Imports AxTransPicture


Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The trgN, trdN and trhN flags record which contacts were found in placement attempt N. A
    ''' form is built only for the attempt whose anchor snapped, and only drops that reach the end
    ''' of the handler with an anchor are counted.
    ''' </summary>
    Private Sub triangle53_4_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle53_4.MouseUpEvent
        ' Button 2 hides this piece and shows triangle53_5 on top of it. The rest of the handler
        ' does not run against triangle53_4.
        If e.button = 2 Then
            triangle53_4.Visible = False
            triangle53_5.Visible = True
            triangle53_5.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then
            ' Only a left-button release clears the drag flag. Releases reporting a button other
            ' than 1 or 2 still run all the placement logic below, but leave _mouseDown unchanged.
            _mouseDown = False
        End If


        ' All nine contact flags are cleared on every release, so a piece picked up and dropped
        ' again starts with no neighbours. Each group of three belongs to one placement attempt:
        ' anchor on the left, anchor on the right, anchor above.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers carried by this piece's own edges: left (g), right (d) and top (h). Each
        ' is the second operand paired with the number on the touching edge of a neighbour, e.g. a
        ' neighbour's right-edge number is always paired with chiffre1g.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 4

        ' triangle gauche

        For a = 1 To 61

            ' Only pieces in odd columns (1, 3, 5) are candidate anchors; the overlap check
            ' further down scans the even columns (2, 4, 6). Every name triangle{1..61}_{1,3,5} is
            ' built and then searched for across all of Panel1.Controls, so one scan makes 183
            ' passes over the panel's controls.
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls

                    If (ctrl.Name = triangle) Then


                        ' A disabled control is taken as a piece already fixed on the board. The
                        ' second test blocks the snap unless this piece's top is more than one
                        ' triangle height above socle1's top.
                        If ctrl.Enabled = False And triangle53_4.Top < (socle1.Top - Me.triangle1_1.Height) Then
                            ' Triangle de la gauche

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads couleur1 and sets couleur. Mid(triangle, 9,
                            ' 12) drops the 8-character "triangle" prefix, so for triangle12_3
                            ' couleur1 becomes "coul12_3d", naming that piece's right-edge code.
                            ' The code is fetched for every disabled candidate, before the
                            ' distance test.
                            couleur_triangle()

                            ' Snap window: this piece must be within 10 pixels vertically of the
                            ' candidate and within 10 pixels horizontally of a point 30 pixels to
                            ' its right. Example: a candidate at Left 200, Top 100 and a drop at
                            ' Left 236, Top 95 give offsets 6 and -5, both inside the window, so
                            ' the piece snaps to Left 230, Top 100.
                            If triangle53_4.Top - ctrl.Top <= 10 And triangle53_4.Top - ctrl.Top >= -10 And triangle53_4.Left - (ctrl.Left + 30) <= 10 And triangle53_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only right-edge codes 3 and 4 accept this piece on that side.
                                ' Any other code inside the window rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre and leaves the right-edge number in
                                    ' chiffred. The value is copied to chiffre2d straight away
                                    ' because later chiffrage calls overwrite the shared result
                                    ' fields.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping writes exact coordinates, so the later scans can
                                    ' test for exact equality instead of a tolerance. Because this
                                    ' happens inside the loop, later candidates in the same scan
                                    ' are compared against the snapped position. Disabling the
                                    ' piece marks it as placed for other pieces' scans.
                                    triangle53_4.Top = ctrl.Top
                                    triangle53_4.Left = ctrl.Left + 30
                                    triangle53_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch moves the piece back to triangle53_1's
                                    ' position and leaves the handler, so no form opens and the
                                    ' counter does not change.
                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Second scan, only after an anchor snapped: it looks for a placed piece exactly 30 pixels
        ' to the right, on the opposite side from the anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then

                            If ctrl2.Enabled = False Then
                                ' Triangle de la gauche

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                ' Here it is the candidate's left edge ("g") that touches this
                                ' piece, so its left-edge code is fetched.
                                couleur_triangle()

                                ' Exact equality works here only because the first scan already
                                ' snapped this piece to whole anchor coordinates.
                                If triangle53_4.Left + 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then

                                    ' A left edge accepts codes 1 through 4, so only a code
                                    ' outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right-side neighbour's number becomes the first
                                        ' operand of the second exercise row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The first scan already disabled this piece, so this
                                        ' rejection path has to re-enable it as well as move it
                                        ' back.
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        triangle53_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next


            Next

        End If

        ' Third scan: a placed piece exactly 53 pixels higher at the same Left, whose bottom edge
        ' ("b") touches this piece's top.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then

                            If ctrl3.Enabled = False Then
                                ' Triangle de la gauche


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle53_4.Top - 53 = ctrl3.Top And triangle53_4.Left = ctrl3.Left Then


                                    ' A bottom edge accepts only codes 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The above neighbour's number feeds the third exercise
                                        ' row.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        triangle53_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next


            Next
        End If



        ' parcours Triangle ............................................
        For h = 1 To 61

            ' Overlap check: a placed piece in an even column at exactly the same coordinates
            ' blocks the drop. It runs even when no anchor was found. In that case an unsnapped
            ' piece that happens to sit exactly on a placed one is sent back, and the right and
            ' above attempts are skipped.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If (ctrl4.Name = triangle4) Then


                        If ctrl4.Enabled = False Then


                            ' The name test leaves out this piece itself. It is in column 4 and,
                            ' once snapped, disabled, so without the test every successful snap
                            ' would match itself and be rejected.
                            If triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And ctrl4.Name <> "triangle53_4" Then

                                triangle53_4.Enabled = True


                                triangle53_4.Top = triangle53_1.Top
                                triangle53_4.Left = triangle53_1.Left

                                triangle53_4.Enabled = True

                                Exit Sub

                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' Only the left-anchor attempt builds its form here; the other attempts run only when this
        ' one found no anchor.
        If trg1 = 1 Then

            ' Each successful drop opens a new calculseul window; this handler keeps no reference
            ' to it once the fields are filled.
            Dim ctr1 As New calculseul
            ctr1.Show()
            ' Timer2 is started and valide is set to "1" for every opened form. Both are shared
            ' with code outside this handler.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the row's sign: 1 gives "+", 2 "-", 3 "x", 4 ":". Row 1 pairs the
            ' left anchor's right-edge number (chiffre2d) with this piece's left number
            ' (chiffre1g).
            If operation = 1 Then
                ctr1.chiffre1.Text = chiffre2d
                ctr1.chiffre2.Text = chiffre1g
                ctr1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the greater operand, as judged by >, is placed first, so the
                ' first operand is never the smaller of the two.
                If chiffre2d > chiffre1g Then
                    ctr1.chiffre1.Text = chiffre2d
                    ctr1.chiffre2.Text = chiffre1g
                Else
                    ctr1.chiffre1.Text = chiffre1g
                    ctr1.chiffre2.Text = chiffre2d
                End If
                ctr1.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Int(2 * Rnd() + 1) yields 1 or 2 with equal odds because Rnd returns a value in
                ' [0, 1). For example 0.7 becomes 2.4 and then 2, which swaps the operands.
                ' Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    ctr1.chiffre1.Text = chiffre2d
                    ctr1.chiffre2.Text = chiffre1g
                Else
                    ctr1.chiffre1.Text = chiffre1g
                    ctr1.chiffre2.Text = chiffre2d
                End If
                ctr1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also places the greater operand first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    ctr1.chiffre1.Text = chiffre2d
                    ctr1.chiffre2.Text = chiffre1g
                Else
                    ctr1.chiffre1.Text = chiffre1g
                    ctr1.chiffre2.Text = chiffre2d
                End If
                ctr1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-side neighbour was found. It pairs that
            ' neighbour's left-edge number with this piece's right number (chiffre1d), using the
            ' same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    ctr1.chiffre3.Text = chiffre3g
                    ctr1.chiffre4.Text = chiffre1d
                    ctr1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        ctr1.chiffre3.Text = chiffre3g
                        ctr1.chiffre4.Text = chiffre1d
                    Else
                        ctr1.chiffre3.Text = chiffre1d
                        ctr1.chiffre4.Text = chiffre3g
                    End If
                    ctr1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' Each row draws its own random order, so the rows of one form can come out in
                    ' different operand orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ctr1.chiffre3.Text = chiffre3g
                        ctr1.chiffre4.Text = chiffre1d

                    Else
                        ctr1.chiffre3.Text = chiffre1d
                        ctr1.chiffre4.Text = chiffre3g

                    End If
                    ctr1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        ctr1.chiffre3.Text = chiffre3g
                        ctr1.chiffre4.Text = chiffre1d


                    Else
                        ctr1.chiffre3.Text = chiffre1d
                        ctr1.chiffre4.Text = chiffre3g


                    End If
                    ctr1.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the above neighbour's bottom-edge number with this piece's top number
            ' (chiffre1h).
            If trh1 = 1 Then

                If operation = 1 Then
                    ctr1.chiffre5.Text = chiffre4b
                    ctr1.chiffre6.Text = chiffre1h
                    ctr1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre4b 3 and chiffre1h 4, for example, the else branch puts 4 first
                    ' and 3 second.
                    If chiffre4b > chiffre1h Then
                        ctr1.chiffre5.Text = chiffre4b
                        ctr1.chiffre6.Text = chiffre1h

                    Else
                        ctr1.chiffre5.Text = chiffre1h
                        ctr1.chiffre6.Text = chiffre4b

                    End If
                    ctr1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ctr1.chiffre5.Text = chiffre4b
                        ctr1.chiffre6.Text = chiffre1h


                    Else
                        ctr1.chiffre5.Text = chiffre1h
                        ctr1.chiffre6.Text = chiffre4b
                    End If

                    ctr1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        ctr1.chiffre5.Text = chiffre4b
                        ctr1.chiffre6.Text = chiffre1h
                    Else
                        ctr1.chiffre5.Text = chiffre1h
                        ctr1.chiffre6.Text = chiffre4b
                    End If

                    ctr1.signe3.Text = ":"
                End If

            End If

            ' A row with no neighbour shows "/" in both operands and in its answer box, which is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                ctr1.chiffre3.Text = "/"
                ctr1.chiffre4.Text = "/"
                ctr1.resultat2.Text = "/"
                ctr1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                ctr1.chiffre5.Text = "/"
                ctr1.chiffre6.Text = "/"
                ctr1.resultat3.Text = "/"
                ctr1.resultat3.Enabled = False
            End If

            ' When only row 1 is filled, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                ctr1.total.Text = "/"
                ctr1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand label of a filled row gets the prefix
            ' nombrechiffre followed by " x". Labels of empty rows are left unchanged.
            If chiffremultiple = 1 Then
                ctr1.m1.Text = nombrechiffre & " x"
                ctr1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    ctr1.m3.Text = nombrechiffre & " x"
                    ctr1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    ctr1.m5.Text = nombrechiffre & " x"
                    ctr1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, mirror image of the first: the anchor is a placed piece on the right,
        ' and this piece lands on its left side.
        If trg1 = 0 Then
            ' triangle de la droite

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then


                            ' The same rule applies: the anchor must be disabled and this piece
                            ' must be more than one triangle height above socle1.
                            If ctrl.Enabled = False And triangle53_4.Top < (socle1.Top - Me.triangle1_1.Height) Then

                                ' The anchor's left edge touches this piece, so its "g" code is
                                ' fetched.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target point is 30 pixels to the left of the candidate, with
                                ' the same 10-pixel window. Example: a candidate at Left 300 and a
                                ' drop at Left 262 give 262 - 270 = -8, which is inside the
                                ' window.
                                If triangle53_4.Top - ctrl.Top <= 10 And triangle53_4.Top - ctrl.Top >= -10 And triangle53_4.Left - (ctrl.Left - 30) <= 10 And triangle53_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' As in the first attempt's right-side check, any code from 1
                                    ' to 4 on the anchor's left edge is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-edge number is paired with this
                                        ' piece's right number in row 1 of this attempt's form.
                                        chiffre2g = chiffreg

                                        triangle53_4.Top = ctrl.Top
                                        triangle53_4.Left = ctrl.Left - 30
                                        triangle53_4.Enabled = False
                                        ' gauche is set only by this attempt, and this handler
                                        ' never resets it.
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' This rejection does not re-enable the piece, unlike the
                                        ' rejections in the later scans.
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If


                        End If

                    Next
                Next
            Next

            ' Looks for a placed piece exactly 30 pixels to the left, whose right edge ("d")
            ' touches this piece.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If ctrl2.Enabled = False Then
                                    ' Triangle de la gauche

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle53_4.Left - 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then

                                        ' A right edge again accepts only codes 3 and 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row 2, paired with this piece's left
                                            ' number.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The above check is the same as in the first attempt and reuses chiffre4b for row 3.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If ctrl3.Enabled = False Then
                                    ' Triangle de la gauche

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle53_4.Top - 53 = ctrl3.Top And triangle53_4.Left = ctrl3.Left Then


                                        ' The accepted bottom-edge codes are again 1 and 4.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' parcours Triangle ............................................

            For h = 1 To 61

                ' The same overlap check as before. If it fires here, the above-anchor attempt is
                ' skipped as well.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If ctrl4.Enabled = False Then

                                ' The self-exclusion by name is needed for the same reason as in
                                ' the first attempt.
                                If triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And ctrl4.Name <> "triangle53_4" Then

                                    triangle53_4.Enabled = True


                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left

                                    triangle53_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the right-anchor attempt. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim ctr2 As New calculseul
                ctr2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ctr2.chiffre1.Text = chiffre2g
                    ctr2.chiffre2.Text = chiffre1d

                    ctr2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Subtraction and division keep the rule that the greater value is placed
                    ' first.
                    If chiffre2g > chiffre1d Then
                        ctr2.chiffre1.Text = chiffre2g
                        ctr2.chiffre2.Text = chiffre1d
                    Else
                        ctr2.chiffre1.Text = chiffre1d
                        ctr2.chiffre2.Text = chiffre2g
                    End If
                    ctr2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    ' The same 1-or-2 draw as in the first attempt decides the multiplication
                    ' operand order.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ctr2.chiffre1.Text = chiffre2g
                        ctr2.chiffre2.Text = chiffre1d
                    Else
                        ctr2.chiffre1.Text = chiffre1d
                        ctr2.chiffre2.Text = chiffre2g
                    End If
                    ctr2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        ctr2.chiffre1.Text = chiffre2g
                        ctr2.chiffre2.Text = chiffre1d
                    Else
                        ctr2.chiffre1.Text = chiffre1d
                        ctr2.chiffre2.Text = chiffre2g
                    End If
                    ctr2.signe1.Text = ":"

                End If

                ' Row 2 is filled only when a left-side neighbour was found by the second scan.
                If trd2 = 1 Then

                    If operation = 1 Then
                        ctr2.chiffre3.Text = chiffre3d
                        ctr2.chiffre4.Text = chiffre1g
                        ctr2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            ctr2.chiffre3.Text = chiffre3d
                            ctr2.chiffre4.Text = chiffre1g
                        Else
                            ctr2.chiffre3.Text = chiffre1g
                            ctr2.chiffre4.Text = chiffre3d
                        End If
                        ctr2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ctr2.chiffre3.Text = chiffre3d
                            ctr2.chiffre4.Text = chiffre1g
                        Else
                            ctr2.chiffre3.Text = chiffre1g
                            ctr2.chiffre4.Text = chiffre3d
                        End If

                        ctr2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            ctr2.chiffre3.Text = chiffre3d
                            ctr2.chiffre4.Text = chiffre1g

                        Else
                            ctr2.chiffre3.Text = chiffre1g
                            ctr2.chiffre4.Text = chiffre3d

                        End If

                        ctr2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when a piece was found directly above.
                If trh2 = 1 Then

                    If operation = 1 Then
                        ctr2.chiffre5.Text = chiffre4b
                        ctr2.chiffre6.Text = chiffre1h
                        ctr2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            ctr2.chiffre5.Text = chiffre4b
                            ctr2.chiffre6.Text = chiffre1h
                        Else
                            ctr2.chiffre5.Text = chiffre1h
                            ctr2.chiffre6.Text = chiffre4b

                        End If

                        ctr2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ctr2.chiffre5.Text = chiffre4b
                            ctr2.chiffre6.Text = chiffre1h
                        Else
                            ctr2.chiffre5.Text = chiffre1h
                            ctr2.chiffre6.Text = chiffre4b
                        End If
                        ctr2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            ctr2.chiffre5.Text = chiffre4b
                            ctr2.chiffre6.Text = chiffre1h

                        Else
                            ctr2.chiffre5.Text = chiffre1h
                            ctr2.chiffre6.Text = chiffre4b

                        End If
                        ctr2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and their answer boxes disabled, as in the
                ' first attempt's form.
                If trd2 = 0 Then
                    ctr2.chiffre3.Text = "/"
                    ctr2.chiffre4.Text = "/"
                    ctr2.resultat2.Text = "/"
                    ctr2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ctr2.chiffre5.Text = "/"
                    ctr2.chiffre6.Text = "/"
                    ctr2.resultat3.Text = "/"
                    ctr2.resultat3.Enabled = False

                End If
                ' The total box is disabled only when rows 2 and 3 are both empty.
                If trd2 = 0 And trh2 = 0 Then
                    ctr2.total.Text = "/"
                    ctr2.total.Enabled = False

                End If

                ' The multiplier prefix is applied to row 1 always, and to rows 2 and 3 only when
                ' they are filled.
                If chiffremultiple = 1 Then

                    ctr2.m1.Text = nombrechiffre & " x"
                    ctr2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ctr2.m3.Text = nombrechiffre & " x"
                        ctr2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        ctr2.m5.Text = nombrechiffre & " x"
                        ctr2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Third attempt, only when neither side anchor snapped: the anchor is a placed piece
        ' above, and this piece snaps 53 pixels below it.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then


                            ' The same placed-piece and height-above-socle1 conditions gate this
                            ' attempt.
                            If ctrl.Enabled = False And triangle53_4.Top < (socle1.Top - Me.triangle1_1.Height) Then

                                ' The anchor's bottom edge touches this piece's top, so its "b"
                                ' code is fetched.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a candidate at Top 100, Left 200 and a drop at Top 160,
                                ' Left 195 give 160 - 100 - 53 = 7 and -5, both within 10, so the
                                ' piece snaps to Top 153, Left 200.
                                If triangle53_4.Top - ctrl.Top - 53 <= 10 And triangle53_4.Top - ctrl.Top - 53 >= -10 And triangle53_4.Left - ctrl.Left <= 10 And triangle53_4.Left - ctrl.Left >= -10 Then

                                    ' A bottom edge accepts only codes 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor's bottom-edge number is paired with this
                                        ' piece's top number chiffre1h in row 1.
                                        chiffre2b = chiffreb

                                        triangle53_4.Top = ctrl.Top + 53
                                        triangle53_4.Left = ctrl.Left
                                        triangle53_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If


                        End If

                    Next
                Next
            Next

            ' Looks for a placed piece exactly 30 pixels to the left, whose right edge ("d")
            ' touches this piece; its number goes to row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If ctrl2.Enabled = False Then
                                    ' Triangle de la gauche

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle53_4.Left - 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then

                                        ' Only right-edge codes 3 and 4 are accepted.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next


                Next
            End If

            ' Looks for a placed piece exactly 30 pixels to the right, whose left edge ("g")
            ' touches this piece. In this attempt, row 3 holds this side neighbour instead of an
            ' above neighbour.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If ctrl3.Enabled = False Then
                                    ' Triangle de la gauche


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle53_4.Left + 30 = ctrl3.Left And triangle53_4.Top = ctrl3.Top Then
                                        ' Any left-edge code from 1 to 4 is accepted.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is paired with this piece's right number
                                            ' chiffre1d in row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' parcours Triangle ............................................
            For h = 1 To 61

                ' The overlap check is repeated for this attempt. A match sends the piece back
                ' even though it had already snapped below its anchor.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then


                            If ctrl4.Enabled = False Then

                                If triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And ctrl4.Name <> "triangle53_4" Then


                                    triangle53_4.Enabled = True


                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left

                                    triangle53_4.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next

            Next
            ' Form for the above-anchor attempt. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim ctr3 As New calculseul
                ctr3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ctr3.chiffre1.Text = chiffre2b
                    ctr3.chiffre2.Text = chiffre1h

                    ctr3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2b 2 and chiffre1h 4, for example, 4 is shown first for
                    ' subtraction.
                    If chiffre2b > chiffre1h Then
                        ctr3.chiffre1.Text = chiffre2b
                        ctr3.chiffre2.Text = chiffre1h
                    Else
                        ctr3.chiffre1.Text = chiffre1h
                        ctr3.chiffre2.Text = chiffre2b
                    End If
                    ctr3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ctr3.chiffre1.Text = chiffre2b
                        ctr3.chiffre2.Text = chiffre1h
                    Else
                        ctr3.chiffre1.Text = chiffre1h
                        ctr3.chiffre2.Text = chiffre2b
                    End If
                    ctr3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        ctr3.chiffre1.Text = chiffre2b
                        ctr3.chiffre2.Text = chiffre1h

                    Else
                        ctr3.chiffre1.Text = chiffre1h
                        ctr3.chiffre2.Text = chiffre2b

                    End If
                    ctr3.signe1.Text = ":"

                End If

                ' Row 2 is filled only when the left neighbour was found.
                If trd3 = 1 Then

                    If operation = 1 Then
                        ctr3.chiffre3.Text = chiffre3d
                        ctr3.chiffre4.Text = chiffre1g
                        ctr3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            ctr3.chiffre3.Text = chiffre3d
                            ctr3.chiffre4.Text = chiffre1g
                        Else
                            ctr3.chiffre3.Text = chiffre1g
                            ctr3.chiffre4.Text = chiffre3d
                        End If

                        ctr3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            ctr3.chiffre3.Text = chiffre3d
                            ctr3.chiffre4.Text = chiffre1g
                        Else
                            ctr3.chiffre3.Text = chiffre1g
                            ctr3.chiffre4.Text = chiffre3d
                        End If

                        ctr3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            ctr3.chiffre3.Text = chiffre3d
                            ctr3.chiffre4.Text = chiffre1g

                        Else
                            ctr3.chiffre3.Text = chiffre1g
                            ctr3.chiffre4.Text = chiffre3d

                        End If

                        ctr3.signe2.Text = ":"


                    End If
                End If

                ' Row 3 is filled only when the right neighbour was found.
                If trh3 = 1 Then

                    If operation = 1 Then

                        ctr3.chiffre5.Text = chiffre4g
                        ctr3.chiffre6.Text = chiffre1d
                        ctr3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        ' The greater-first rule for subtraction applies here too, using the >
                        ' comparison.
                        If chiffre4g > chiffre1d Then

                            ctr3.chiffre5.Text = chiffre4g
                            ctr3.chiffre6.Text = chiffre1d

                        Else
                            ctr3.chiffre5.Text = chiffre1d
                            ctr3.chiffre6.Text = chiffre4g

                        End If

                        ctr3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            ctr3.chiffre5.Text = chiffre4g
                            ctr3.chiffre6.Text = chiffre1d
                        Else

                            ctr3.chiffre5.Text = chiffre1d
                            ctr3.chiffre6.Text = chiffre4g

                        End If

                        ctr3.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            ctr3.chiffre5.Text = chiffre4g
                            ctr3.chiffre6.Text = chiffre1d


                        Else
                            ctr3.chiffre5.Text = chiffre1d
                            ctr3.chiffre6.Text = chiffre4g

                        End If
                        ctr3.signe3.Text = ":"
                    End If
                End If

                ' Empty rows are shown as "/" with their answer boxes disabled, as in the other
                ' forms.
                If trd3 = 0 Then
                    ctr3.chiffre3.Text = "/"
                    ctr3.chiffre4.Text = "/"
                    ctr3.resultat2.Text = "/"
                    ctr3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    ctr3.chiffre5.Text = "/"
                    ctr3.chiffre6.Text = "/"
                    ctr3.resultat3.Text = "/"
                    ctr3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    ctr3.total.Text = "/"
                    ctr3.total.Enabled = False
                End If

                ' The multiplier prefix rule is the same as in the other two forms.
                If chiffremultiple = 1 Then

                    ctr3.m1.Text = nombrechiffre & " x"
                    ctr3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        ctr3.m3.Text = nombrechiffre & " x"
                        ctr3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        ctr3.m5.Text = nombrechiffre & " x"
                        ctr3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No anchor snapped in any attempt, so the piece returns to triangle53_1's position. It
        ' keeps whatever Enabled state it had, since only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle53_4.Top = triangle53_1.Top
            triangle53_4.Left = triangle53_1.Left


        End If

        ' compteurtriangle counts successful drops, and compteur displays the count. Every
        ' rejection leaves the handler earlier, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
