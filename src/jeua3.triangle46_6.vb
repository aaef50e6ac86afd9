' Handles releasing the mouse over the draggable piece triangle46_6 in Panel1. It tries to snap
' the piece next to an already placed piece, checks the colour code on every edge it now touches,
' and on success opens a calculseul form holding one sum per touching edge. Three placement cases
' are tried in a fixed order: to the right of a piece, to its left, then below it. A later case
' runs only when no earlier one snapped, so at most one calculseul form opens per release. The
' handler works through variables declared outside it, calling couleur_triangle after setting
' couleur1 and chiffrage after setting chiffre, then reading couleur, chiffreg, chiffred and
' chiffreb. A failed check sends the piece back to triangle46_1's position and leaves early, while
' a completed placement disables the piece and raises the count in compteur.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler ends early and counts nothing when a colour check fails or an overlap is found.
    ''' Only a pass that snaps the piece and clears every later check reaches the counter at the
    ''' end.
    ''' </summary>
    Private Sub triangle46_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_6.MouseUpEvent
        ' Button 2 is the right button. It swaps this piece for triangle46_1, which stays at its
        ' own position and is brought to the front so it draws over the pieces around it. The
        ' placement code below does not run for triangle46_6.
        If e.button = 2 Then
            triangle46_6.Visible = False
            triangle46_1.Visible = True
            triangle46_1.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag. Any button other than 1 or 2 still runs
        ' the placement checks below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These are local, so each successful release builds a fresh calculseul form rather than
        ' reusing one from an earlier drop.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' The flags are declared outside this handler and would otherwise keep the previous
        ' release's values. Suffix 1 belongs to the right-of case, 2 to the left-of case and 3 to
        ' the below case. In each triple, g marks the snap to the anchor piece, while d and h mark
        ' the two further neighbours that add a second and third sum to the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own numbers: 2 on its left edge, 3 on its right edge and 6 on its
        ' top edge. Every sum built below pairs one of them with the number on the touching edge
        ' of a neighbour.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1h = 6

        ' Case 1 looks for a placed piece with an odd second index (1, 3 or 5) that this piece was
        ' dropped just to the right of. All 61 x 3 candidate names are built, and each is compared
        ' by name against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count as placed and can act as anchors. A drop is
                        ' considered only while this piece is higher than socle1's top by at least
                        ' triangle1_1's height; a lower drop never snaps in any of the three
                        ' cases.
                        If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 strips the eight letters of "triangle", so
                            ' triangle12_3 yields coul12_3d. The suffix names the anchor edge
                            ' being touched: d for its right edge, g for a left edge and b for a
                            ' bottom edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the call has to come after
                            ' couleur1 is set for the current candidate.
                            couleur_triangle()

                            ' The snap tolerance is 10 either way around the spot 30 to the right
                            ' of the anchor. For an anchor at Top 100, Left 200 and a drop at Top
                            ' 105, Left 238, the differences are 5 and 8, both in range, so the
                            ' piece snaps to Top 100, Left 230.
                            If (triangle46_6.Top - ctrl.Top <= 10 And triangle46_6.Top - ctrl.Top >= -10 And (triangle46_6.Left - (ctrl.Left + 30) <= 10 And triangle46_6.Left - (ctrl.Left + 30) >= -10)) Then
                                ' A right edge accepts colour codes 1 to 4. Any other code sends
                                ' the piece back and abandons this release.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffrage reads the same coul name through chiffre, and for
                                    ' a right edge its number is taken from chiffred. This becomes
                                    ' the first operand of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle46_6.Top = ctrl.Top
                                    triangle46_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The side-neighbour
                                    ' reject paths below switch it back on so it can be dragged
                                    ' again.
                                    triangle46_6.Enabled = False

                                    trg1 = 1
                                Else
                                    ' This return skips the overlap check, the form and the
                                    ' counter entirely.
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' The second neighbour in case 1 is a placed odd piece exactly 30 to the right at the same
        ' Top. Exact equality replaces the tolerance because the piece has just been moved to
        ' exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle46_6.Left + 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                    ' A left edge accepts only colours 1 and 4. The neighbour's
                                    ' number becomes chiffre3g and pairs with this piece's right
                                    ' number in row 2.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A colour mismatch on a side neighbour undoes the snap.
                                        ' The piece returns to triangle46_1's spot and is
                                        ' re-enabled, and no form or count is made even though
                                        ' trg1 is already 1.
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        triangle46_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' The third neighbour in case 1 is a placed odd piece exactly 53 above at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle46_6.Top - 53 = ctrl3.Top And triangle46_6.Left = ctrl3.Left Then
                                    ' A bottom edge accepts only colours 2 and 4. Its number
                                    ' becomes chiffre4b and pairs with this piece's top number in
                                    ' row 3.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        triangle46_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next

        End If


        ' This overlap check runs whether or not anything snapped. If a placed even-indexed piece
        ' (2, 4 or 6) sits at exactly the same Top and Left, the drop is undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle46_6 is excluded by name. It is disabled once snapped and
                            ' would otherwise always match its own position.
                            If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                triangle46_6.Enabled = True
                                triangle46_6.Top = triangle46_1.Top
                                triangle46_6.Left = triangle46_1.Left
                                triangle46_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Case 1 succeeded. Row 1 of the new form pairs the anchor's right number chiffre2d with
        ' this piece's left number chiffre1g.
        If trg1 = 1 Then

            calcul1 = New calculseul()
            calcul1.Show()

            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For any other
            ' value, the number and sign boxes of the present rows keep whatever calculseul starts
            ' with.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first by the > comparison. For example,
                ' chiffre2d 5 and chiffre1g 2 show 5 - 2 rather than 2 - 5.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Multiplication picks the order at random. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2. For example, Rnd 0.7 gives 2.4, so mul is 2
                ' and this piece's number goes first.
                Randomize()

                mul = Int((2 - 1 + 1) * Rnd() + 1)


                If mul = 1 Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction, so 6 and 2 are shown
                ' as 6 : 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this piece's right number chiffre1d, using the same
            ' ordering rules as row 1.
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

                    mul = Int((2 - 1 + 1) * Rnd() + 1)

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

            ' Row 3 pairs the bottom number of the piece above, chiffre4b, with this piece's top
            ' number chiffre1h.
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

                    mul = Int((2 - 1 + 1) * Rnd() + 1)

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

            ' A row with no neighbour shows "/" in both operands and in its answer box, and the
            ' answer box is disabled.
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

            ' total becomes "/" and disabled only when both extra rows are missing. With at least
            ' one extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand of a present row gets the label
            ' nombrechiffre followed by " x". m1 and m2 are always labelled, because row 1 always
            ' exists in this branch.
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

        ' Case 2 is tried only when case 1 did not snap. It checks for a drop just left of a
        ' placed odd piece, touching that piece's left edge (suffix g).
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For an anchor at Left 200, the target spot is Left 170. A drop
                                ' at Left 165 gives a difference of -5, which is in range, so the
                                ' piece snaps to Left 170.
                                If (triangle46_6.Top - ctrl.Top <= 10 And triangle46_6.Top - ctrl.Top >= -10 And triangle46_6.Left - (ctrl.Left - 30) <= 10 And triangle46_6.Left - (ctrl.Left - 30) >= -10) Then
                                    ' As in the case 1 side check, a left edge accepts only
                                    ' colours 1 and 4. Its number chiffre2g is later paired with
                                    ' this piece's right number chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_6.Top = ctrl.Top
                                        triangle46_6.Left = ctrl.Left - 30
                                        triangle46_6.Enabled = False

                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The second neighbour in case 2 is on the far side: a placed odd piece exactly 30 to
            ' the left.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle46_6.Left - 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                        ' That piece's right edge accepts colours 1 to 4. Its
                                        ' number chiffre3d pairs with this piece's left number
                                        ' chiffre1g in row 2.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' As in case 1, the third neighbour is the piece exactly 53 above. Its bottom edge
            ' must be colour 2 or 4, and its number becomes chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle46_6.Top - 53 = ctrl3.Top And triangle46_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If


            ' The overlap check is repeated here because case 2 may have moved the piece to a new
            ' spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                    triangle46_6.Enabled = True
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    triangle46_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The case 2 form uses these rows: chiffre2g against chiffre1d, chiffre3d against
            ' chiffre1g, and chiffre4b against chiffre1h.
            If trg2 = 1 Then

                calcul2 = New calculseul()
                calcul2.Show()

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

                    ' This uses the same 1-or-2 draw as case 1. Randomize reseeds before each
                    ' draw.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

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


                ' Row 2 of case 2 comes from the left-hand neighbour found with trd2.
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

                        mul = Int((2 - 1 + 1) * Rnd() + 1)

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

                        mul = Int((2 - 1 + 1) * Rnd() + 1)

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

                ' As in case 1, missing rows show "/" and their answer boxes are disabled.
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

                ' Operand labels are written only for rows that are present.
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

        ' Case 3 runs only when neither side snap happened, and checks for a drop below a placed
        ' odd piece. The test subtracts 53 so that exactly 53 below counts as zero offset. For an
        ' anchor at Top 100 and a drop at Top 160, 160 - 100 - 53 = 7 is in range, so the piece
        ' snaps to Top 153 at the anchor's Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                If (triangle46_6.Top - ctrl.Top - 53 <= 10 And triangle46_6.Top - ctrl.Top - 53 >= -10 And (triangle46_6.Left - ctrl.Left <= 10 And triangle46_6.Left - ctrl.Left >= -10)) Then
                                    ' The anchor's bottom edge must be colour 2 or 4. Its number
                                    ' chiffre2b pairs with this piece's top number chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle46_6.Top = ctrl.Top + 53
                                        triangle46_6.Left = ctrl.Left
                                        triangle46_6.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' In case 3 both side neighbours are checked and no piece above is searched for,
            ' because the anchor is the piece above. The left neighbour sits exactly 30 to the
            ' left, and its right edge accepts colours 1 to 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle46_6.Left - 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' This value pairs with this piece's left number
                                            ' chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The right neighbour sits exactly 30 to the right, and its left edge must be colour 1
            ' or 4. Unlike cases 1 and 2, the h flag here marks this right-hand piece rather than
            ' a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle46_6.Left + 30 = ctrl3.Left And triangle46_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' This value pairs with this piece's right number
                                            ' chiffre1d in row 3.
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If


            ' The overlap check is repeated for the spot case 3 may have snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                    triangle46_6.Enabled = True
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    triangle46_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The case 3 form uses these rows: chiffre2b against chiffre1h, chiffre3d against
            ' chiffre1g, and chiffre4g against chiffre1d.
            If trg3 = 1 Then

                calcul3 = New calculseul()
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

                    mul = Int((2 - 1 + 1) * Rnd() + 1)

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


                ' Row 2 appears only when the left-hand neighbour matched.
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

                        mul = Int((2 - 1 + 1) * Rnd() + 1)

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

                ' Row 3 appears only when the right-hand neighbour matched.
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

                        mul = Int((2 - 1 + 1) * Rnd() + 1)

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

                ' Missing rows are blanked with "/" just as in the other two cases.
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

                ' As before, operand labels are written only for rows that are present.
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

        ' Every flag is 0 here when no anchor was in range or the drop was too low against socle1.
        ' The piece then goes back to triangle46_1's position.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then

            triangle46_6.Top = triangle46_1.Top
            triangle46_6.Left = triangle46_1.Left
        End If

        ' A flag can be set here only after every colour and overlap check passed. So
        ' compteurtriangle rises by exactly one per completed placement and is shown through
        ' compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
