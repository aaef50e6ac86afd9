' Handles the release of the mouse on tile triangle26_5: a right click swaps it for triangle26_6,
' while a left release tries to attach it to a tile already fixed in Panel1. Three placement
' passes are tried in order, with the fixed tile on its left, on its right or below it. Each pass
' snaps the tile inside a 10-pixel tolerance, then checks the touching edges of neighbours by
' reading couleur after calling couleur_triangle with a key in couleur1, and reads their numbers
' by calling chiffrage with the same key in chiffre. A mismatched edge or an exact overlap with a
' fixed odd-suffixed tile sends the tile back to triangle26_2's position and ends the handler.
' When a pass attaches the tile, a new calculseul form opens with one operation row per matched
' edge, and the placed-tile counter rises.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle26_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_5.MouseUpEvent
        ' Right button hides this tile and brings triangle26_6 to the front in its place. The
        ' handler leaves here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle26_5.Visible = False
            triangle26_6.Visible = True
            triangle26_6.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release (code 1) clears _mouseDown; the placement checks below still
        ' run for any button other than the right one handled above.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, for passes 1, 2 and 3, whether the tile attached to an anchor
        ' (trg), to a side neighbour (trd) and to a tile below it (trh). They are cleared on every
        ' release so an earlier drop's results never carry into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this tile's three edges, each paired with the number on
        ' the touching edge of a neighbour: chiffre1g with a d value, chiffre1d with a g value,
        ' and chiffre1b with an h value.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 8

        ' test fixe

        For a = 1 To 61 Step 1
            ' Each candidate name, triangle1_2 up to triangle61_6, has an even suffix only, so the
            ' moving tile triangle26_5 is never taken as its own anchor.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Panel1.Controls is walked in full for every name, which gives 183 name builds
                ' times the number of controls per pass, and the walk does not stop at the first
                ' match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as an anchor only once it is disabled, which is how a
                        ' placed tile is marked here, and only if its top lies higher than one
                        ' triangle1_1 height above socle1's top.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle3_4 gives the key coul3_4d; the trailing letter picks the
                            ' edge (g, d or h) whose color couleur_triangle is asked for.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tile must sit within 10 pixels, both ways, of the slot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 100, Top 200 and a
                            ' drop at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5,
                            ' both in range, so the tile snaps to Left 130, Top 200.
                            If triangle26_5.Top - ctrl.Top <= 10 And triangle26_5.Top - ctrl.Top >= -10 And triangle26_5.Left - (ctrl.Left + 30) <= 10 And triangle26_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only color codes 3 and 4 accept a tile against the anchor's
                                ' right edge. Any other code is a mismatch: the tile goes back and
                                ' the handler ends.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffre must hold the same key before chiffrage is called.
                                    ' The result is read back from chiffred and copied to
                                    ' chiffre2d at once, because chiffred is reused by later
                                    ' lookups.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping replaces the approximate drop point with the exact
                                    ' slot, which the exact equality tests of the neighbour and
                                    ' overlap checks below depend on. Disabling the tile marks it
                                    ' as placed.
                                    triangle26_5.Top = ctrl.Top
                                    triangle26_5.Left = ctrl.Left + 30
                                    triangle26_5.Enabled = False
                                    ' trg1 = 1 gates the neighbour searches, the form and the
                                    ' counter below, and it keeps passes two and three from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' Every rejection returns the tile by copying Top and Left
                                    ' from triangle26_2. Exit Sub then skips the form and the
                                    ' counter.
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' With the tile snapped, look for a fixed tile exactly 30 pixels to its right on the same
        ' row; its g edge must have color 1 or 4 to match.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only disabled, that is placed, tiles count as neighbours; the height
                            ' limit used for anchors is not applied here.
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The comparison is exact, not the 10-pixel tolerance used for the
                                ' anchor, because placed tiles already sit on snapped positions.
                                If triangle26_5.Left + 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' chiffre3g keeps the neighbour's number for the second
                                        ' operation row, where it is paired with chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the tile is also re-enabled, because the
                                        ' anchor step above disabled it.
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next


            Next

        End If

        ' The same search runs for a fixed tile exactly 53 pixels below on the same column, whose
        ' h edge must have color 2 or 4; its number goes to chiffre4h for the third row.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' 53 is the vertical step between a tile and the one under it;
                                ' pass three uses the same offset to snap a tile above an anchor.
                                If triangle26_5.Top + 53 = ctrl3.Top And triangle26_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next


            Next

        End If

        ' Overlap guard: a disabled tile with an odd suffix (_1, _3 or _5) sitting at exactly this
        ' tile's Top and Left rejects the drop. The guard runs whether or not the anchor step
        ' succeeded.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' triangle26_5 is itself among the odd names and, once snapped, is
                            ' disabled at its own position, so without the name test every
                            ' accepted drop would be rejected.
                            If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then
                                triangle26_5.Enabled = True
                                triangle26_5.Top = triangle26_2.Top
                                triangle26_5.Left = triangle26_2.Left
                                triangle26_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Each successful attachment opens a fresh calculseul form without waiting for it, starts
        ' Timer2 and sets valide to 1 before the operand labels are filled.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = 1


            ' operation selects the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, each shown by the sign label. Any other value leaves row one's labels
            ' untouched here.
            If operation = 1 Then

                ' Row one pairs the anchor's right-edge number chiffre2d with the tile's left
                ' number chiffre1g.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, and on a tie the else branch puts
                ' the tile's own chiffre1g first. Example: chiffre2d = 3 and chiffre1g = 5 show as
                ' 5 - 3.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields 1 or 2
                ' because Rnd lies in [0, 1). The two factors of the product are therefore shown
                ' in a random order.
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
                ' Division also puts the larger number first, so 2 against 6 shows as 6 : 2.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' The second row is filled only when a side neighbour matched. It pairs the
            ' neighbour's chiffre3g with the tile's chiffre1d under the same ordering rules as row
            ' one.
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
                    ' The order of this row's factors is drawn again, independently of row one.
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

            ' Third row: the number below (chiffre4h) against the tile's bottom number chiffre1b,
            ' again ordered by operation.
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
            ' A row without a matching neighbour shows "/" in both operands and in its answer box.
            ' The box is disabled so it cannot be filled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            ' The same is done for the third row when nothing matched below.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' With only row one present, the total box is blanked and disabled the same way.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x"; the m labels of rows marked "/" are left as they are.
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

        ' gauche mobile deuxieme triangle
        If trg1 = 0 Then
            ' Second pass, reached only when no anchor took the tile on its right. Here the tile
            ' is tested against the slot 30 pixels left of a fixed even-suffixed tile, using the
            ' anchor's g edge.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a drop at Left 75,
                                ' Top 204 give 75 - 70 = 5 and 204 - 200 = 4, so the tile snaps to
                                ' Left 70, Top 200.
                                If triangle26_5.Top - ctrl.Top <= 10 And triangle26_5.Top - ctrl.Top >= -10 And triangle26_5.Left - (ctrl.Left - 30) <= 10 And triangle26_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 and 4 accept a tile against the anchor's left edge;
                                    ' any other code sends the tile back and ends the handler.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's left-edge number for row
                                        ' one, paired with the tile's right number chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle26_5.Top = ctrl.Top
                                        triangle26_5.Left = ctrl.Left - 30
                                        triangle26_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass.
                                        gauche = 1
                                    Else

                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' Side check to the left of the snapped tile: a fixed tile whose Left is 30 less and
            ' whose d edge has code 3 or 4 supplies chiffre3d for row two.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The equality is exact here too, so the neighbour must lie on
                                    ' the very slot beside the snapped position.
                                    If triangle26_5.Left - 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next


                Next
            End If
            ' The bottom check is the same as in pass one: the fixed tile 53 pixels below provides
            ' chiffre4h when its h edge has code 2 or 4.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle26_5.Top + 53 = ctrl3.Top And triangle26_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next


                Next
            End If

            ' The overlap guard repeats, tested against the position this pass may have snapped
            ' to.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then

                                If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then

                                    triangle26_5.Enabled = True
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left

                                    triangle26_5.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Form for pass two: row one pairs chiffre2g with chiffre1d, row two pairs chiffre3d
            ' with chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = 1


                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger number goes first; a tie shows the tile's chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Same random ordering of the factors as in pass one.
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

                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        ' Row two puts the larger of chiffre3d and chiffre1g first; a tie shows
                        ' chiffre1g first.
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

                If trh2 = 1 Then


                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else


                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Empty rows get "/" and disabled boxes as in pass one, keyed here on trd2 and
                ' trh2.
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
                ' The m labels are prefixed the same way as in pass one, but only on rows this
                ' pass filled.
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

        ' mobile haut troisième triangle

        If trg1 = 0 And trg2 = 0 Then
            ' Third pass, tried only when neither side pass attached the tile. The tile must sit
            ' about 53 pixels above a fixed even-suffixed tile, matched on the anchor's h edge
            ' with code 2 or 4.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 turns the gap into an offset from the slot above.
                                ' Example: an anchor at Top 200, Left 100 and a drop at Top 150,
                                ' Left 106 give 150 - 200 + 53 = 3 and 6, so the tile snaps to Top
                                ' 147, Left 100.
                                If triangle26_5.Top - ctrl.Top + 53 <= 10 And triangle26_5.Top - ctrl.Top + 53 >= -10 And triangle26_5.Left - ctrl.Left <= 10 And triangle26_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the anchor's top-edge number for row
                                        ' one, paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle26_5.Top = ctrl.Top - 53
                                        triangle26_5.Left = ctrl.Left
                                        triangle26_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' Left neighbour: Left 30 less on the same row and a d edge with code 3 or 4 give
            ' chiffre3d and set trd3.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_5.Left - 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next


                Next
            End If
            ' Right neighbour: a fixed tile 30 pixels to the right whose g edge has code 1 or 4
            ' also sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle26_5.Left + 30 = ctrl3.Left And triangle26_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next


                Next
            End If
            ' The overlap guard checks the position chosen by this pass.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then

                                    triangle26_5.Enabled = True
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left
                                    triangle26_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' Form for pass three: row one pairs chiffre2h with chiffre1b, and row two pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then


                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = 1


                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger of chiffre2h and chiffre1b goes first; a tie shows chiffre1b
                    ' first.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Row two puts the larger of chiffre3d and chiffre1g first; a tie shows
                        ' chiffre1g first.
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
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Rows left empty get "/" and disabled boxes as in the other passes.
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


        ' At most one pass can attach per release, since each later pass requires the earlier trg
        ' flags to be 0. compteurtriangle therefore rises by exactly one per accepted drop and is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that found no anchor within tolerance in any pass is not stopped by an Exit Sub,
        ' so it ends here with the tile returned to triangle26_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle26_5.Top = triangle26_2.Top
            triangle26_5.Left = triangle26_2.Left

        End If

    End Sub

End Class
