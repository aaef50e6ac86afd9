' Handles the release of a dragged triangle piece on Panel1 and decides where it lands. Three
' placements are tried in turn: just to the right of an already placed odd-numbered piece, just to
' its left, then just below it. Each first match must be within 10 pixels and must pass a colour
' test before the piece snaps into place. After a snap, the handler looks for exact contacts on
' the piece's two other edges and rejects any overlap with a placed even-numbered piece. It then
' opens a calculseul window with up to three operations built from the pieces' edge values, and
' counts the placement. All state lives in fields outside this handler (the tr flags, the chiffre
' values, couleur, couleur1, chiffre), and it must be set in a fixed order: couleur1 before each
' couleur_triangle call, chiffre before each chiffrage call.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is either a snapped, disabled piece with a calculation window and a higher
    ''' counter, or the piece put back at triangle23_1's position. Any early Exit Sub skips both the
    ''' window and the counter.
    ''' </summary>
    Private Sub triangle23_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_2.MouseUpEvent

        ' The right button swaps this piece for triangle23_3 and brings that one to the front. The
        ' placement checks below do not run afterwards for triangle23_2.
        If e.button = 2 Then
            triangle23_2.Visible = False
            triangle23_3.Visible = True
            triangle23_3.BringToFront()
            Exit Sub
        End If

        ' Any button value other than 2, including 1, falls through to the placement checks below;
        ' only button 1 also clears the drag flag.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' None of these flags are local, so they are cleared on every release. trg1, trg2 and trg3
        ' record which of the three placements succeeded, and the trd and trh flags record extra
        ' edge contacts. Values left over from an earlier drop would otherwise fill rows of the
        ' new calculation window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values. chiffre1g is paired with a neighbour's "d"
        ' value, chiffre1d with a "g" value and chiffre1h with a "b" value in the operations built
        ' below.
        chiffre1g = 3
        chiffre1d = 8
        chiffre1h = 7

        ' First placement, with the piece to the right of a neighbour. Only names with an odd
        ' second index (_1, _3, _5) are candidate neighbours, and each generated name is compared
        ' with every control in Panel1, so a name with no control is simply never matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, because this handler
                        ' disables a piece when it snaps. The height test only allows drops above
                        ' the base by at least one piece height: with socle1.Top 500 and a height
                        ' of 50, Top must be below 450.
                        If Not ctrl.Enabled And triangle23_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle17_3" gives "coul17_3d". couleur1 must hold this name
                            ' before couleur_triangle runs, since couleur is tested right after
                            ' the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is plus or minus 10 pixels around the spot 30 pixels
                            ' right of the neighbour. For a neighbour at Left 100 and Top 200, a
                            ' drop at Left 137 and Top 195 gives 7 and -5, so it matches and snaps
                            ' to Left 130, Top 200.
                            If triangle23_2.Top - ctrl.Top <= 10 And triangle23_2.Top - ctrl.Top >= -10 And triangle23_2.Left - (ctrl.Left + 30) <= 10 And triangle23_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only a couleur value of 1 or 4 accepts this edge. Any other
                                ' value, for example 2, sends the piece home at once.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre set to the same edge name,
                                    ' and chiffred is read straight after it as the neighbour's
                                    ' value for this contact.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle23_2.Top = ctrl.Top
                                    triangle23_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Because of this, the
                                    ' overlap scan further down must exclude this piece by name.
                                    triangle23_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece returns to triangle23_1's position.
                                    ' Exit Sub also skips the calculation window and the counter.
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The secondary passes compare with exact equality because the piece now sits on exact
        ' snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This looks for a placed piece touching the right edge, whose
                                ' Left is exactly 30 more. With the piece at Left 130, a control
                                ' at Left 160 and the same Top matches, and its "g" value is
                                ' tested with couleur 3 or 4.
                                If triangle23_2.Left + 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The primary pass already disabled the piece, so a
                                        ' rejected extra contact must re-enable it as well as send
                                        ' it home.
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        triangle23_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a placed piece exactly 53 pixels above, at the same Left. Its "b" value
        ' is accepted with couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With the piece at Top 253 and Left 130, a control at Top 200 and
                                ' Left 130 matches.
                                If triangle23_2.Top - 53 = ctrl3.Top And triangle23_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        triangle23_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: any placed even-numbered piece (_2, _4, _6) at exactly the same position
        ' as the snapped piece undoes the placement. This runs even when no snap happened, in
        ' which case the piece keeps its dropped position for the comparison.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test is needed because this piece is itself a disabled
                            ' even-numbered control after snapping and would otherwise always
                            ' match itself.
                            If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                triangle23_2.Enabled = True
                                triangle23_2.Top = triangle23_1.Top
                                triangle23_2.Left = triangle23_1.Left
                                triangle23_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Row 1 of the window pairs the neighbour's "d" value with this piece's chiffre1g, and the
        ' form is shown before its fields are filled.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the row unfilled.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first so the result is not negative:
                ' chiffre2d 2 against chiffre1g 3 gives "3 - 2". When the values are equal, the
                ' else branch runs, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and Int(2 * Rnd() + 1) is 1 or 2 because Rnd is
                ' below 1. For example, Rnd 0.7 gives Int(2.4), which is 2, so the operands are
                ' swapped for multiplication.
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
                ' Division also puts the larger value first: 8 and 2 give "8 : 2".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand contact was accepted, pairing its "g" value
            ' chiffre3g with this piece's chiffre1d.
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
            ' Row 3 comes from the contact above, pairing chiffre4b with chiffre1h and using the
            ' same ordering rules as rows 1 and 2.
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
            'chiffres non remplis
            If trd1 = 0 Then
                ' An empty row shows "/" in both operands and its result, and the result box is
                ' disabled so it cannot be answered.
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
            ' The total is disabled only when neither extra row was filled, so a single-row
            ' calculation has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' With chiffremultiple set to 1, each filled row's operand labels get nombrechiffre
            ' followed by " x" as a prefix, and empty rows keep their labels unchanged.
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
        'trainage 2
        If trg1 = 0 Then
            ' Second placement, tried only when the first did not snap: the piece sits to the left
            ' of a neighbour, near ctrl.Left - 30, and the neighbour's "g" edge is tested with
            ' couleur 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle23_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For a neighbour at Left 100 and Top 200, a drop at Left 64 and
                                ' Top 208 gives 4 and 8, so it matches and snaps to Left 70, Top
                                ' 200.
                                If triangle23_2.Top - ctrl.Top <= 10 And triangle23_2.Top - ctrl.Top >= -10 And triangle23_2.Left - (ctrl.Left - 30) <= 10 And triangle23_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_2.Top = ctrl.Top
                                        triangle23_2.Left = ctrl.Left - 30
                                        triangle23_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side placement, and this
                                        ' handler never clears it.
                                        gauche = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The extra contact on the other side is a placed piece exactly 30 pixels to the left.
            ' Its "d" value is accepted with couleur 1 or 4 and stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_2.Left - 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The contact above is checked as in the first placement, 53 pixels up at the same
            ' Left, and it reuses chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle23_2.Top - 53 = ctrl3.Top And triangle23_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap test as after the first placement. A match reverts the snap
            ' and exits before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                    triangle23_2.Enabled = True
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    triangle23_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For this placement, row 1 pairs chiffre2g with chiffre1d and row 2 pairs chiffre3d
            ' with chiffre1g, so every neighbour value meets the piece's own value for the
            ' touching edge.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g 4 and chiffre1d 8, the else branch shows "8 - 4".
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
                ' Row 2 is filled only when the left-hand contact passed its colour test.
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
                ' Row 3 again pairs the value from the piece above with chiffre1h.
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
                'chiffres non remplis
                If trd2 = 0 Then
                    ' Rows whose contact was not found are blanked and their results disabled, as
                    ' for the first placement.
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
                ' The total is disabled only when both extra contacts are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The prefix labels follow the same rule: rows 1 and 2 always, and the others only
                ' when their contact exists.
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

        ' Third placement, tried only when neither side placement snapped: the piece sits below a
        ' neighbour, near ctrl.Top + 53, and the neighbour's "b" edge is tested with couleur 2 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle23_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For a neighbour at Top 200 and Left 100, a drop at Top 258 and
                                ' Left 95 gives 258 - 200 - 53 = 5 and -5, so it snaps to Top 253,
                                ' Left 100.
                                If triangle23_2.Top - ctrl.Top - 53 <= 10 And triangle23_2.Top - ctrl.Top - 53 >= -10 And triangle23_2.Left - ctrl.Left <= 10 And triangle23_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap is to exactly 53 pixels below, which is the
                                        ' offset the secondary passes of the other placements use
                                        ' for the piece above.
                                        triangle23_2.Top = ctrl.Top + 53
                                        triangle23_2.Left = ctrl.Left
                                        triangle23_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this placement the left contact (30 pixels left, "d" edge, couleur 1 or 4) fills
            ' chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_2.Left - 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right contact (30 pixels right, "g" edge, couleur 3 or 4) fills chiffre4g, which
            ' becomes row 3 here instead of a value from above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_2.Left + 30 = ctrl3.Left And triangle23_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap with a placed even-numbered piece cancels this placement too, and the name
            ' test again skips the piece itself.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                    triangle23_2.Enabled = True
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    triangle23_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the value from the piece above, chiffre2b, with this piece's chiffre1h.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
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
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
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

                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d, unlike the other
                ' placements, where row 3 comes from above.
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
                'chiffres non remplis
                If trd3 = 0 Then
                    ' Missing contacts are blanked and their result boxes disabled.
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
                ' The total stays usable when at least one extra contact exists.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The multiplier prefixes are added only to rows that were filled.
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

        'Ici ce qui va permettre d'avoir les triangles qui retourne sur leur position originel
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When nothing snapped, for instance after a drop in empty space or too low near the
            ' base, the piece returns to triangle23_1's position. It stays enabled, so it can be
            ' dragged again.
            triangle23_2.Top = triangle23_1.Top
            triangle23_2.Left = triangle23_1.Left
        End If
        'Compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Only a snap that survived every check reaches this point, because each rejection
            ' exits earlier, so the counter counts accepted placements only.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
