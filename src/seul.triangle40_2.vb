' Handles the release of the draggable tile triangle40_2 on Panel1: it snaps the tile beside a
' placed tile whose touching edge has an accepted colour, then opens a calculseul form built from
' the numbers of the touching edges. Three placements are tried in order: to the right of a placed
' tile, to its left, and below it. A later placement is only tried when the earlier ones found no
' match. Each check puts an edge name in couleur1, calls couleur_triangle and reads couleur; then
' it puts the name in chiffre, calls chiffrage and reads chiffred, chiffreg or chiffreb. A wrong
' colour, or landing exactly on another placed even-suffix tile, sends the tile back to
' triangle40_1's spot and ends the handler; a successful drop adds one to compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle40_2. In the checks below, e.button is 1
    ''' for the left button and 2 for the right button, the usual VB mouse-button codes.
    ''' </summary>
    Private Sub triangle40_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_2.MouseUpEvent
        ' Button 2 hides this tile and shows triangle40_3 in its place. The drop logic below does
        ' not run.
        If e.button = 2 Then
            triangle40_2.Visible = False
            triangle40_3.Visible = True
            triangle40_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears the drag flag. Any other button apart from 2 still falls
        ' through to the drop logic below, but without clearing _mouseDown.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags record which neighbours matched on this drop. trg1, trg2 and trg3 mark
        ' the anchoring tile for placements 1, 2 and 3. The trd and trh flags mark each
        ' placement's extra rows. All nine are cleared first so that every check below starts from
        ' no match.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge numbers: chiffre1g for its g edge, chiffre1d for its d
        ' edge and chiffre1h for its h edge. In the calculation rows, each one is paired with the
        ' number on the neighbouring edge it touches.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 8




        ' Placement 1 looks for a placed tile that this tile was dropped to the right of. Only
        ' names with an odd suffix (1, 3 or 5) are candidates. Every name costs a full scan of
        ' Panel1.Controls, so this pass makes 61 × 3 = 183 scans.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' Mid from position 9 skips the eight letters of "triangle", so triangle12_3
                ' yields couleur1 = "coul12_3d". The length 12 only caps how much of the suffix is
                ' taken.
                triangle = "triangle" & a & "_" & b
                ' Only controls inside Panel1 are found. A built name with no matching control is
                ' simply passed over.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as placed, since a tile is disabled when it
                        ' snaps. A match also needs this tile's top to sit above socle1 by at
                        ' least the height of triangle1_1. For a lower drop, no tile matches in
                        ' this pass.
                        If ctrl.Enabled = False And triangle40_2.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed odd tile, near or far. Only
                            ' the couleur read inside the proximity test below affects the result.
                            couleur_triangle()
                            ' The target spot is 30 px right of the placed tile, at the same top,
                            ' with 10 px of tolerance each way. Example: a tile at Left 100, Top
                            ' 200 gives the spot 130,200. A drop at 137,195 is off by 7 and -5 and
                            ' matches. A drop at 141,200 is off by 11 and does not.
                            If triangle40_2.Top - ctrl.Top <= 10 And triangle40_2.Top - ctrl.Top >= -10 And triangle40_2.Left - (ctrl.Left + 30) <= 10 And triangle40_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The placed tile's d edge accepts colour 2 or 4. Any other colour
                                ' rejects the drop at once, without trying placements 2 or 3.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes the edge name from chiffre. Its d result is
                                    ' kept in chiffre2d for the first row of the calculation.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping makes the position exact, which the neighbour
                                    ' checks below depend on: they compare with = and have no
                                    ' tolerance. Disabling the tile marks it as placed for every
                                    ' later drop of another tile.
                                    triangle40_2.Top = ctrl.Top
                                    triangle40_2.Left = ctrl.Left + 30
                                    triangle40_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejected: the tile goes back to triangle40_1's position and
                                    ' the handler ends, so no counter change and no form follow.
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' With the tile snapped, this looks for a second placed tile exactly 30 px to its right at
        ' the same top. Finding none is not an error; trd1 just stays 0 and row 2 of the form is
        ' blanked.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    ' The name is built the same way, but with the g suffix, because a right-hand
                    ' neighbour touches this tile with its g edge.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle40_2.Left + 30) = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then
                                    ' A right-hand neighbour's g edge accepts colour 3 or 4,
                                    ' mirroring the d-edge rule used for the anchor.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A wrong colour undoes the whole placement. The tile is
                                        ' moved back and re-enabled so it can be dragged again,
                                        ' and the handler ends before any form opens.
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        triangle40_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If


                            End If

                        End If


                    Next
                Next
            Next

        End If
        ' Next comes a placed tile exactly 53 px above with the same left. Example: a tile snapped
        ' at 130,200 needs the upper tile at 130,147.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle40_2.Top - 53) = ctrl3.Top And triangle40_2.Left = ctrl3.Left Then
                                    ' The upper tile's b edge accepts colour 1 or 4. Any other
                                    ' colour undoes the placement, as with the right-hand
                                    ' neighbour.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Placements 1 and 2 both store the upper tile's number in
                                        ' chiffre4b. It is only read when that placement's trh
                                        ' flag is 1.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        triangle40_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If


                            End If

                        End If


                    Next
                Next
            Next

        End If

        ' Collision check: a placed tile with an even suffix at exactly this position means the
        ' spot is taken, so the drop is undone. triangle40_2 is excluded by name because its own
        ' suffix is even and it may already be disabled after snapping. This check runs even when
        ' trg1 is 0, against the unsnapped drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                triangle40_2.Enabled = True

                                triangle40_2.Top = triangle40_1.Top
                                triangle40_2.Left = triangle40_1.Left
                                triangle40_2.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next
            Next

        Next
        ' Only a drop that found the anchoring tile opens a form. Each such drop creates and shows
        ' a new calculseul instance.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' Timer2 is started and valide is set to "1" as soon as the form is shown, before its
            ' rows are filled.
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the anchor's d number with this tile's g number. operation picks the
            ' sign: 1 adds, 2 subtracts, 3 multiplies, 4 divides. Any other value leaves the row's
            ' numbers and sign as the form created them.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger value by the > comparison is written first. Example:
                ' chiffre2d 3 against chiffre1g 8 shows 8 - 3. Equal values take the Else branch,
                ' which displays the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0,1), so Int(2 * Rnd() + 1) is 1 or 2 with even odds. It
                ' only decides which factor is written first. Randomize reseeds the generator each
                ' time.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, with the larger value first, so
                ' the dividend is never the smaller of the two.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"

            End If

            ' Row 2 exists only when the right-hand neighbour matched. It pairs that neighbour's g
            ' number with this tile's d number (7), under the same operation and ordering rules as
            ' row 1.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' Row 3 exists only when the tile above matched. It pairs that tile's b number with
            ' this tile's h number (8).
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
                    mul = Int(2 * Rnd() + 1)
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


            ' A row without a matching neighbour shows "/" for both numbers and for its answer,
            ' and its answer box is disabled.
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
            ' The total box is disabled only when row 1 stands alone. Having either extra row
            ' keeps it enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both numbers of each shown row get nombrechiffre followed
            ' by " x"; for example, nombrechiffre 3 gives "3 x". Rows blanked with "/" get no
            ' prefix.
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
        ' Placement 2 is tried only when placement 1 found nothing: it handles a tile dropped to
        ' the left of a placed tile. It uses the same odd-suffix scan and the same socle test as
        ' placement 1.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle40_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The spot is 30 px left of the placed tile, with the same 10 px
                                ' tolerance. Example: a tile at 100,200 gives the spot 70,200, and
                                ' a drop at 64,203 is off by -6 and 3 and matches.
                                If triangle40_2.Top - ctrl.Top <= 10 And triangle40_2.Top - ctrl.Top >= -10 And triangle40_2.Left - (ctrl.Left - 30) <= 10 And triangle40_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' This tile's right edge meets the placed tile's g edge, which
                                    ' accepts colour 3 or 4. A mismatch ends the handler without
                                    ' trying placement 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_2.Top = ctrl.Top
                                        triangle40_2.Left = ctrl.Left - 30
                                        triangle40_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement, and this
                                        ' handler never resets it.
                                        gauche = 1

                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The second neighbour for placement 2 lies exactly 30 px further left at the same
            ' top. Its d edge must carry colour 2 or 4, and its number pairs with this tile's g
            ' number in row 2.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle40_2.Left - 30) = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If

                            End If


                        Next
                    Next
                Next

            End If

            ' As in placement 1, the tile above must sit exactly 53 px higher with the same left,
            ' and its b edge must carry colour 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle40_2.Top - 53) = ctrl3.Top And triangle40_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If

                            End If


                        Next
                    Next
                Next

            End If
            ' This is the same collision check as in placement 1. It tests the spot from placement
            ' 2, or the raw drop position when placement 2 did not match.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                    triangle40_2.Enabled = True

                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    triangle40_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next

            Next
            ' Form for placement 2: row 1 pairs the anchor's g number (chiffre2g) with this tile's
            ' d number. The operation codes and ordering rules are the same as in the first form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this tile's g number
                ' (8).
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 pairs the upper tile's b number with this tile's h number, exactly as in
                ' the first form.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Rows without a neighbour are blanked with "/", and the total is disabled only
                ' when row 1 stands alone, as in the first form.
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

        ' Placement 3 is tried only when neither side placement matched: it handles a tile dropped
        ' below a placed tile. Its rows 2 and 3 come from side neighbours rather than from a tile
        ' above.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle40_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The spot is 53 px under the placed tile, with the same left and
                                ' 10 px of tolerance. Example: a tile at 100,200 gives the spot
                                ' 100,253, and a drop at 95,258 is off by -5 and 5 and matches.
                                If triangle40_2.Top - ctrl.Top - 53 <= 10 And triangle40_2.Top - ctrl.Top - 53 >= -10 And (triangle40_2.Left - ctrl.Left <= 10) And triangle40_2.Left - ctrl.Left >= -10 Then
                                    ' The upper tile's b edge accepts colour 1 or 4, the same rule
                                    ' the other placements apply to a tile above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle40_2.Top = ctrl.Top + 53
                                        triangle40_2.Left = ctrl.Left
                                        triangle40_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' From the snapped spot, a placed tile exactly 30 px left whose d edge carries colour
            ' 2 or 4 supplies row 2 and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle40_2.Left - 30) = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If

                            End If


                        Next
                    Next
                Next

            End If

            ' A placed tile exactly 30 px right whose g edge carries colour 3 or 4 supplies row 3
            ' and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle40_2.Left + 30) = ctrl3.Left And triangle40_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is used only by this placement, in row 3,
                                            ' where it is paired with this tile's d number.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If

                            End If


                        Next
                    Next
                Next

            End If

            ' This is the same collision check, applied to the spot from placement 3 or to the raw
            ' drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                    triangle40_2.Enabled = True

                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    triangle40_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next

            Next

            ' Form for placement 3: row 1 pairs the upper tile's b number with this tile's h
            ' number. Row 2 pairs the left neighbour's d number with this tile's g number. Row 3
            ' pairs the right neighbour's g number with this tile's d number.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 follows the same operation and ordering rules. Here chiffre3d comes from
                ' the left neighbour found in placement 3.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 uses chiffre4g and chiffre1d; it is the only form row in this handler
                ' built from a right-hand neighbour's g number paired with this tile's d number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Blank rows and the total box follow the same "/" rules as the other two forms.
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
        ' No placement matched, and no check ended the handler early, so the tile returns to
        ' triangle40_1's spot. This includes a drop too low on the board, since the socle test
        ' then blocks every match.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_2.Top = triangle40_1.Top
            triangle40_2.Left = triangle40_1.Left
        End If

        ' At most one trg flag can be 1, because placements 2 and 3 run only while the earlier
        ' flags are 0. So a successful drop adds exactly one to the counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
