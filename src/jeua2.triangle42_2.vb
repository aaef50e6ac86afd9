' Handles the release of a movable triangle piece on a board of picture controls in Panel1,
' snapping it next to an already placed piece and opening arithmetic exercises for the edges that
' touch. Placed pieces are marked by Enabled = False, and candidates are found by building names
' such as triangle5_3 and scanning Panel1.Controls for them. Three anchor searches run in order:
' piece to the right of a placed triangle, to its left, then below it. Each later search runs only
' if the earlier ones snapped nothing. Neighbouring edges are checked through couleur_triangle and
' their values read through chiffrage, both via shared fields, and a calculseul form receives up
' to three operand pairs. A colour mismatch or an overlap sends the piece back to the position of
' triangle42_1.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Everything after the button checks depends on the current Top and Left of triangle42_2. The
    ''' trg flags record which anchor search succeeded, and the trd and trh flags record whether a
    ''' second or third edge also touches. Together they decide which rows of the calculseul form
    ''' are filled and whether the counter goes up. Every Exit Sub in this handler comes before any
    ''' form is created, so an early exit leaves the counter unchanged and opens no form.
    ''' </summary>
    Private Sub triangle42_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_2.MouseUpEvent
        ' Button 2 is the right button in the VB6 mouse convention. It swaps this piece for
        ' triangle42_3 and brings that control to the front so it draws above the others.
        ' Returning here skips placement entirely, so a right-button release never snaps or
        ' counts.
        If e.button = 2 Then
            Me.triangle42_2.Visible = False
            Me.triangle42_3.Visible = True
            Me.triangle42_3.BringToFront()
            Exit Sub
        End If
        ' Only a button-1 release clears _mouseDown. A release of any button other than 1 or 2
        ' still falls through to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they keep their values from the previous
        ' drop. Clearing them first keeps an earlier placement from choosing rows or incrementing
        ' the counter now.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed values of this piece for its g, d and h edges. Each is the second operand paired
        ' with the value read from the facing edge of a neighbour; for example, chiffre2d read
        ' from the anchor is paired with chiffre1g.
        chiffre1g = 7 : chiffre1d = 7 : chiffre1h = 3
        ' First anchor search, which places the piece to the right of a placed triangle. Names are
        ' built for indices 1 to 61 with the odd suffixes 1, 3 and 5, giving 183 names. Each name
        ' is looked up by walking every control in Panel1, so the work grows with names times
        ' controls. The scan does not stop at a match, and later controls are compared against the
        ' position left by any snap.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece already on the board, so only placed
                        ' triangles can serve as anchors. The height test keeps low drops out: if
                        ' socle1.Top were 500 and triangle1_1 were 50 high, a piece with Top 460
                        ' would not be checked against any anchor.
                        If ctrl.Enabled = False And triangle42_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle5_3 gives "5_3" and couleur1 becomes "coul5_3d". The length
                            ' of 12 only caps the index part. couleur1 is always assigned just
                            ' before couleur_triangle and couleur is tested just after, so keep
                            ' that order when editing.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap window is plus or minus 10 pixels around the spot 30 pixels
                            ' right of the anchor at the same Top. Example: an anchor at Left 100,
                            ' Top 100 and a drop at Left 137, Top 108 differ by 7 and 8, so the
                            ' piece matches and moves to Left 130, Top 100. A drop at Left 145
                            ' differs by 15 and is ignored.
                            If (triangle42_2.Top - ctrl.Top) <= 10 And (triangle42_2.Top - ctrl.Top) >= -10 And (triangle42_2.Left - (ctrl.Left + 30)) <= 10 And (triangle42_2.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The anchor's d edge accepts only couleur 1 or 4. Any other value
                                ' sends the piece back onto triangle42_1 and ends the handler,
                                ' even if a later anchor in the scan would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set to the same key as couleur1, and chiffred is
                                    ' copied right after the call. chiffre2d therefore holds the
                                    ' anchor's d-edge value for the first operand pair.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates. The neighbour checks below
                                    ' compare positions with plain equality, so they only find
                                    ' neighbours once the piece sits on this grid.
                                    triangle42_2.Top = ctrl.Top
                                    triangle42_2.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, which makes it a
                                    ' possible anchor or neighbour for later drops. The overlap
                                    ' check below skips this control by name, because once
                                    ' disabled it would otherwise match its own position.
                                    triangle42_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Runs only after a snap. It looks for a placed triangle exactly 30 pixels to the right at
        ' the same Top, whose g edge touches the piece's d edge. Unlike the anchor search, there
        ' is no tolerance here.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This key uses the g suffix; for example, triangle9_1 gives
                                ' "coul9_1g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle42_2.Left + 30 = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                    ' The g edge accepts couleur 2 or 4. On a mismatch the snapped
                                    ' piece is re-enabled and returned to triangle42_1, so it
                                    ' counts as unplaced again.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg

                                        ' trd1 turns on the second row of the form, which pairs
                                        ' chiffre3g with chiffre1d.
                                        trd1 = 1
                                    Else
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        triangle42_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Third check: a placed triangle 53 pixels above with the same Left, whose b edge faces
        ' the piece's h edge. For example, a piece snapped to Top 153, Left 100 matches a triangle
        ' at Top 100, Left 100.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle42_2.Top - 53 = ctrl3.Top And triangle42_2.Left = ctrl3.Left Then
                                    ' Any couleur from 1 to 4 is accepted on a b edge. Any other
                                    ' value rejects the drop, as in the side checks.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb

                                        ' trh1 turns on the third row, which pairs chiffre4b with
                                        ' chiffre1h.
                                        trh1 = 1
                                    Else
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        triangle42_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not a snap happened. If a placed control with suffix 2, 4
        ' or 6 sits at exactly this Top and Left, the piece is re-enabled and sent back to
        ' triangle42_1. Only even suffixes are checked here, while the searches above use only odd
        ' ones.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since
                            ' triangle42_2 has suffix 2 and is disabled after a snap.
                            If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                triangle42_2.Enabled = True
                                triangle42_2.Top = triangle42_1.Top
                                triangle42_2.Left = triangle42_1.Left
                                triangle42_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        If trg1 = 1 Then
            ' A new calculseul is created on each successful drop, and this handler does not close
            ' earlier ones. The form is shown first and filled afterwards, so its fields are
            ' written while it is already visible.
            Dim calcul1 As New calculseul
            calcul1.Show()

            ' Row 1 pairs the anchor's value chiffre2d with the piece's chiffre1g. operation
            ' selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For subtraction the greater of the two, as compared by >, goes first; for
                ' example, 3 and 7 are shown as 7 - 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. 2 * Rnd() lies in [0, 2), so Int(... +
                ' 1) is 1 or 2 with roughly equal chance; for example, Rnd() = 0.73 gives
                ' Int(2.46) = 2 and puts chiffre1g first. The order only changes how the product
                ' is presented.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater value first as the dividend, so 3 and 7 appear as
                ' 7 : 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = ":"

            End If

            ' Row 2 is filled only when a right-hand neighbour was found, using the same ordering
            ' rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 uses the triangle above, setting chiffre4b from its b edge against the piece's
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Unused rows show "/" in both operands and in the result. The result box is disabled,
            ' so no answer can be typed there.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total box is blanked and disabled when neither row 2 nor row 3 is in use.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the multiplier labels show nombrechiffre followed by "
            ' x", so a value of 10 gives "10 x". Row 1 always gets them; rows 2 and 3 get them
            ' only if in use.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second anchor search, tried only when the first snapped nothing. The piece goes to the
        ' left of a placed triangle, so the target spot is 30 pixels left of the anchor and the
        ' anchor's g edge is the one that touches.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The same ±10 window, now centred on ctrl.Left - 30. An anchor at
                                ' Left 100 accepts drops with Left from 60 to 80 and snaps the
                                ' piece to Left 70.
                                If (triangle42_2.Top - ctrl.Top) <= 10 And (triangle42_2.Top - ctrl.Top) >= -10 And (triangle42_2.Left - (ctrl.Left - 30)) <= 10 And (triangle42_2.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' couleur 2 or 4 is accepted, as on every g edge in this
                                    ' handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle42_2.Top = ctrl.Top
                                        triangle42_2.Left = ctrl.Left - 30
                                        triangle42_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Checks the other side: a placed triangle exactly 30 pixels to the left whose d edge
            ' meets the piece's g edge, giving the pair chiffre3d and chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle42_2.Left - 30) = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same check as in the first search for a triangle 53 pixels above. It writes
            ' chiffre4b, the field that the first search's third row also uses.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle42_2.Top - 53 = ctrl3.Top And triangle42_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as after the first search, now at the position chosen by the
            ' second search.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                    triangle42_2.Enabled = True
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    triangle42_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                ' Row 1 here pairs chiffre2g from the anchor with chiffre1d, because the piece's d
                ' edge faces the anchor.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"

                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"

                    End If

                End If
                ' Row 3 pairs chiffre4b with chiffre1h, as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third anchor search, run only when neither side search snapped. The piece is placed
        ' directly below a triangle, with its h edge against the anchor's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The target spot is 53 pixels below the anchor with the same
                                ' Left, within ±10 on each axis. Example: an anchor at Top 100,
                                ' Left 100 and a drop at Top 150, Left 96 give -3 and -4, so the
                                ' piece snaps to Top 153, Left 100.
                                If (triangle42_2.Top - ctrl.Top - 53) <= 10 And (triangle42_2.Top - ctrl.Top - 53) >= -10 And (triangle42_2.Left - ctrl.Left) <= 10 And (triangle42_2.Left - ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 pixels below the anchor.
                                        ' The side-neighbour checks that follow compare against
                                        ' this position with exact equality.
                                        triangle42_2.Top = ctrl.Top + 53
                                        triangle42_2.Left = ctrl.Left

                                        triangle42_2.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbour check: a triangle exactly 30 pixels left whose d edge is read into
            ' chiffre3d, to be paired with chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle42_2.Left - 30 = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-neighbour check: a triangle exactly 30 pixels right whose g edge is read into
            ' chiffre4g, to be paired with chiffre1d in row 3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle42_2.Left + 30 = ctrl3.Left And triangle42_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check, now at the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                    triangle42_2.Enabled = True
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    triangle42_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()


                ' Row 1 pairs the anchor's b value chiffre2b with the piece's chiffre1h. In this
                ' form, rows 2 and 3 come from the side neighbours instead of the triangle above.
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"

                End If
                ' Row 2 uses the left neighbour, with chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the right neighbour, with chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor was found in any search, so the piece is put back at triangle42_1's position.
        ' No form opens and the counter stays as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_2.Top = triangle42_1.Top
            triangle42_2.Left = triangle42_1.Left
        End If

        ' The counter rises by one for each release that snapped to an anchor, however many rows
        ' were filled.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
