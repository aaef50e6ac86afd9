' Handles the mouse release over the puzzle piece triangle53_4. It decides whether the piece snaps
' onto the board and, if it does, opens a calculseul window of sums built from edge numbers. Three
' placement passes are tried in order: beside a placed piece on its left, beside one on its right,
' then below one. A later pass runs only when every earlier pass failed to snap. Each edge is read
' by setting couleur1 or chiffre, calling couleur_triangle or chiffrage, and then reading couleur
' or chiffreg, chiffred or chiffreb, so every call must directly follow its setup. A rejected drop
' returns the piece to triangle53_1's position, while an accepted one disables it and raises the
' placed-piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle53_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_4.MouseUpEvent
        ' A right click swaps the visible piece to triangle53_5. The placement checks below do not
        ' run for triangle53_4.
        If e.button = 2 Then
            ' No position is copied between the two controls here, so triangle53_5 shows wherever
            ' it currently is.
            triangle53_4.Visible = False
            triangle53_5.Visible = True
            ' BringToFront keeps the newly shown piece above any overlapping control in the panel.
            triangle53_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button except the right one falls
        ' through to the placement logic with that flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
            ' relâcher la souris
        End If

        ' The nine flags must start at zero because the pass gating and the result window test
        ' them. trgN marks a snap in pass N, and trdN and trhN mark whether rows 2 and 3 of that
        ' pass's result window have a matched neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed edge numbers of this piece: 1 on its g side, 1 on its d side and 4
        ' on its h side. Each is paired in the result window with the number on the touching edge
        ' of a neighbour.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 4
        ' Pass 1 looks for a placed anchor whose right-hand slot this piece was dropped into. The
        ' names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 are built, and each name
        ' is matched against every control in Panel1, which makes 183 full scans of the panel.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 this gives triangle12_3.
                triangle = "triangle" & a & "_" & b
                ' Controls are matched only by Name, so any control whose name is outside this
                ' pattern is ignored.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls can be anchors, since a dropped piece is disabled
                        ' once placed. The height test rejects a drop whose top is not above
                        ' socle1's top by at least one piece height (triangle1_1.Height).
                        If ctrl.Enabled = False And triangle53_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid starting at character 9 skips the eight letters of "triangle",
                            ' so triangle12_3 gives coul12_3d; the length 12 only caps the copy.
                            ' couleur is read right after the call, so the call must follow this
                            ' assignment.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way around the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 200, Top 100 and a
                            ' drop at Left 237, Top 95 give a horizontal offset of 237 - 230 = 7
                            ' and a vertical offset of -5, so the piece snaps.
                            If triangle53_4.Top - ctrl.Top <= 10 And triangle53_4.Top - ctrl.Top >= -10 And (triangle53_4.Left - (ctrl.Left + 30)) <= 10 And (triangle53_4.Left - (ctrl.Left + 30)) >= -10 Then

                                ' Only colours 3 and 4 are accepted on the anchor's d edge. Any
                                ' other value rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's d-edge number is kept in chiffre2d because
                                    ' chiffrage is called again for the other edges. The result
                                    ' window later pairs it with chiffre1g.
                                    chiffre2d = chiffred
                                    ' Snapping is what lets the neighbour and overlap tests below
                                    ' work, since those tests compare coordinates with = rather
                                    ' than with a tolerance.
                                    triangle53_4.Top = ctrl.Top
                                    triangle53_4.Left = ctrl.Left + 30
                                    triangle53_4.Enabled = False 'empêcher de bouger un triangle déjà déposé
                                    ' trg1 = 1 unlocks the two neighbour searches and the result
                                    ' window for this pass. It also skips passes 2 and 3.
                                    trg1 = 1
                                Else

                                    ' A bad colour sends the piece back to triangle53_1's position
                                    ' and leaves at once, so neither the window nor the counter is
                                    ' touched.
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

        ' Row 2 of pass 1 looks for a placed odd-suffixed piece exactly 30 pixels to the right at
        ' the same Top. Exact equality can succeed only because the piece was snapped to the
        ' anchor's grid above.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix reads the neighbour's g edge. That edge touches
                                ' this piece's d edge, which is why it is later paired with
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_4.Left + 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
                                    ' Any colour from 1 to 4 is accepted on a g edge. Anything
                                    ' else rejects the whole drop even though the anchor already
                                    ' matched, so the piece is re-enabled and returned.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' For example, if chiffrage yields chiffreg = 2, row 2
                                        ' later shows 2 next to chiffre1d = 1.
                                        chiffre3g = chiffreg

                                        trd1 = 1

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

        ' Row 3 of pass 1 looks for a placed odd-suffixed piece exactly 53 pixels above with the
        ' same Left. Its b edge faces this piece's h edge; 53 is the vertical step between rows
        ' used throughout this handler.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle53_4.Top - 53 = ctrl3.Top And triangle53_4.Left = ctrl3.Left Then
                                    ' Only colours 1 and 4 are accepted on a b edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row 3, where it is paired with chiffre1h
                                        ' = 4.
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

        ' The overlap check sends the piece back if another placed even-suffixed piece has exactly
        ' the same Top and Left. The name test is needed because triangle53_4 is itself
        ' even-suffixed and, once snapped, disabled, so it would otherwise match itself. The check
        ' runs even when pass 1 did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And ctrl4.Name <> "triangle53_4" Then
                                triangle53_4.Enabled = True
                                triangle53_4.Top = triangle53_1.Top
                                triangle53_4.Left = triangle53_1.Left
                                triangle53_4.Enabled = True
                                ' Leaving here skips the result window and the counter, so an
                                ' overlapping drop changes neither.
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' This builds the result window for pass 1. Row 1 pairs the anchor's edge with this
        ' piece's touching edge, and rows 2 and 3 are filled only for neighbours that matched.
        If trg1 = 1 Then

            ' A new calculseul is created for every accepted drop, and nothing here closes earlier
            ' ones.
            Dim calcul As New calculseul

            calcul.Show()

            ' operation selects the arithmetic: 1 for addition, 2 for subtraction, 3 for
            ' multiplication and 4 for division. Any other value leaves the operand and sign
            ' labels of every row untouched here.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the greater operand goes first, so the difference is not
                ' negative. With chiffre2d = 3 and chiffre1g = 1 the row reads 3 - 1. When the two
                ' are equal, the else branch puts chiffre1g first, which reads the same.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' The order of the factors is random. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd + 1) is either 1 or 2. For example, Rnd = 0.7 gives
                ' Int(2.4) = 2, which puts chiffre1g first.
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
                ' Division also puts the greater value first, so 4 and 2 read as 4 : 2 whichever
                ' edge holds which.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's g edge (chiffre3g) with this piece's d edge
            ' (chiffre1d), using the same operand rules as row 1.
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
                    ' Each multiplication row draws its own order independently, so row 2 may be
                    ' swapped while row 1 is not.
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

            ' Row 3 pairs the upper neighbour's b edge (chiffre4b) with this piece's h edge
            ' (chiffre1h = 4). For subtraction with chiffre4b = 2 the row reads 4 - 2.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h

                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If

                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h

                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If

                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h

                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If

                    calcul.signe3.Text = ":"

                End If
            End If

            ' A row without a matched neighbour shows / in its operand and result fields, and its
            ' result box is disabled so it cannot be answered.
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
            ' With neither neighbour matched, the total box is closed too, which leaves row 1 as
            ' the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by x as a prefix; for example, nombrechiffre = 3 gives 3 x. m1 and m2
            ' belong to row 1, m3 and m4 to row 2, and m5 and m6 to row 3, and rows marked / are
            ' skipped.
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

        '2 ème calcul


        If trg1 = 0 Then
            ' Pass 2 runs only when pass 1 did not snap. Its anchor is a placed odd-suffixed piece
            ' to the right, and the drop must lie within 10 pixels of the spot 30 pixels left of
            ' it. The anchor's g edge, in any colour from 1 to 4, touches this piece's d edge.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' For triangle7_5 this builds coul7_5g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 108 give offsets of 165 - 170 = -5 and 8, so the piece snaps
                                ' to Left 170, Top 100.
                                If triangle53_4.Top - ctrl.Top <= 10 And triangle53_4.Top - ctrl.Top >= -10 And triangle53_4.Left - (ctrl.Left - 30) <= 10 And triangle53_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_4.Top = ctrl.Top
                                        triangle53_4.Left = ctrl.Left - 30
                                        triangle53_4.Enabled = False 'empêcher de bouger un triangle déjà déposé
                                        trg2 = 1
                                        ' gauche is set to 1 only in this pass, and this handler
                                        ' never resets it.
                                        gauche = 1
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


            ' Row 2 of pass 2 looks exactly 30 pixels to the left for a piece whose d edge, in
            ' colour 3 or 4, touches this piece's g edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_4.Left - 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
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

            ' Row 3 of pass 2 is the same upper-neighbour check as in pass 1 and writes the same
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle53_4.Top - 53 = ctrl3.Top And triangle53_4.Left = ctrl3.Left Then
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
            ' This is the same overlap check as in pass 1, and it runs whether or not pass 2
            ' snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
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

            ' Pass 2's window pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. The d and g sides are swapped against pass 1 because the
            ' anchor now sits on the other side.
            If trg2 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 1 and chiffre1d = 1 are equal, so the else branch runs
                    ' and the row reads 1 - 1.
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
                ' Row 2 here uses the left neighbour found above, so its d-edge number meets this
                ' piece's g-edge number 1.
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

                ' Row 3 is filled exactly as in pass 1, from the piece 53 pixels above.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h

                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b

                        End If

                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h

                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b

                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h

                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b

                        End If

                        calcul.signe3.Text = ":"

                    End If
                End If

                ' The placeholder rules match pass 1: a missing neighbour shows / and its result
                ' box is disabled.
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
                ' The multiplier prefixes follow the same row mapping as in pass 1.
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

        '3 ème calcul

        If trg1 = 0 And trg2 = 0 Then
            ' Pass 3 runs only when neither side placement snapped. Its anchor is a placed
            ' odd-suffixed piece above, and the drop must be within 10 pixels of the spot 53
            ' pixels below it at the same Left. The anchor's b edge must be colour 1 or 4.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 and a drop at Top 160,
                                ' Left 195 give offsets of 160 - 100 - 53 = 7 and -5, so the piece
                                ' snaps to Top 153, Left 200.
                                If (triangle53_4.Top - ctrl.Top - 53) <= 10 And (triangle53_4.Top - ctrl.Top - 53) >= -10 And (triangle53_4.Left - ctrl.Left) <= 10 And (triangle53_4.Left - ctrl.Left) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle53_4.Top = ctrl.Top + 53
                                        triangle53_4.Left = ctrl.Left
                                        triangle53_4.Enabled = False 'empêcher de bouger un triangle déjà déposé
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


            ' With the anchor above, row 2 uses the left neighbour's d edge (colour 3 or 4) and
            ' row 3 uses the right neighbour's g edge (colour 1 to 4). In this pass trh3 therefore
            ' marks a side neighbour, not an upper one.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_4.Left - 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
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

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_4.Left + 30 = ctrl3.Left And triangle53_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is written only here and is read only by
                                            ' row 3 of pass 3.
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

            ' This is the same overlap check, and it runs whether or not pass 3 snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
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
            ' Pass 3's window pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d, so this piece's h edge now meets the anchor above.
            If trg3 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h

                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b

                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h

                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b

                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h

                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b

                    End If

                    calcul.signe1.Text = ":"

                End If

                ' Row 2 of pass 3 comes from the left neighbour, as in pass 2.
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

                ' Example: chiffre4g = 5, chiffre1d = 1 and operation = 2 make row 3 read 5 - 1.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d

                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If

                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d

                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d

                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If

                        calcul.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour get the same / placeholders and disabled result boxes
                ' as in the other passes.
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
                ' The multiplier labels are applied only to rows that were filled.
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

        ' A drop that matched no anchor, including one not high enough above socle1, returns to
        ' triangle53_1's position. Enabled is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_4.Top = triangle53_1.Top
            triangle53_4.Left = triangle53_1.Left
        End If
        ' Each accepted drop adds one to the counter. Since trg2 can be set only when trg1 is 0
        ' and trg3 only when both are 0, one drop adds at most one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
