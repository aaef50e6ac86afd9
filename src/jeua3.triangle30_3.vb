' Handles the mouse release of the tile triangle30_3. A right-button release swaps it for
' triangle30_4. Any other release tests the tile against tiles already placed on Panel1, which are
' the ones with Enabled = False, and then either snaps it into a slot or sends it back to
' triangle30_2's position. Three placements are tried in order: a placed anchor on its left, then
' on its right, then below it, each within a ±10 pixel window. After a snap, exact-position scans
' look for more neighbours, and an occupancy scan can still cancel the move. The colour and number
' of each neighbour edge pass through the shared fields couleur1/couleur and
' chiffre/chiffred/chiffreg/chiffreh around calls to couleur_triangle and chiffrage. A move that
' succeeds opens a calculseul form with one arithmetic row per matching edge and raises
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    Private Sub triangle30_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_3.MouseUpEvent

        ' The right button hides this tile and brings triangle30_4 forward. The handler leaves here,
        ' so the placement checks below do not run for triangle30_3.
        If e.button = 2 Then  'bouton droit de la souris : retourner le triangle trouvé à son emplacement initial

            ' Only Visible changes here, not Enabled, so a hidden triangle30_3 that was placed
            ' earlier still counts in every scan below, because those scans test Enabled and not
            ' Visible.
            triangle30_3.Visible = False
            triangle30_4.Visible = True
            ' BringToFront moves triangle30_4 to the top of its container's z-order, so it is
            ' drawn over any tile it overlaps.
            triangle30_4.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears _mouseDown. A release with any button other than 1 or 2 skips
        ' both branches and still runs the placement logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These nine flags are shared fields. Without this reset they would keep the results of
        ' the previous drop. Each trd/trh flag stays 0 unless a later scan sets it, and the form
        ' code turns a 0 into a "/" row.
        trg1 = 0 'initialiser à zéro toutes les variables (pour chaque trg1 par ex) dans le cas où la trg pourrait trouver sa place'
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle30_3's own edge numbers. chiffre1g is paired with the neighbour on its
        ' left, chiffre1d with the one on its right, and chiffre1b with the one 53 px below.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 1
        ' Only names ending in _2, _4 or _6 are scanned as neighbours, so 61 × 3 = 183 names are
        ' built, and each one walks all of Panel1.Controls to find the control with that name.
        For a = 1 To 61 'construction de toutes les 'trg1'possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be placed (disabled) and sit higher than socle1 by at
                        ' least one tile height. For example, with socle1.Top = 400 and a height
                        ' of 50, only tiles with Top < 350 qualify.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 just takes the rest. So "triangle12_4" gives "12_4",
                            ' and couleur1 becomes "coul12_4d", naming the anchor's "d" edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle takes no arguments. The code sets couleur1 before
                            ' the call and reads couleur after it, so this order must be kept.
                            couleur_triangle()
                            ' The drop counts only within 10 px of the slot just right of the
                            ' anchor, at (anchor.Top, anchor.Left + 30). For an anchor at (120,
                            ' 200), a drop at (127, 236) differs by 7 and 6 and snaps. A drop at
                            ' (127, 242) is 12 off and does not.
                            If triangle30_3.Top - ctrl.Top <= 10 And triangle30_3.Top - ctrl.Top >= -10 And triangle30_3.Left - (ctrl.Left + 30) <= 10 And triangle30_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' For the anchor's "d" edge, colours 1 and 4 are accepted. Any
                                ' other colour rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    ' Same field protocol as couleur_triangle: chiffre is set
                                    ' first, and this right edge's number is then read from
                                    ' chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact anchor coordinates matters because the
                                    ' trd1/trh1 scans and the occupancy scan compare positions
                                    ' with strict equality.
                                    triangle30_3.Top = ctrl.Top
                                    triangle30_3.Left = ctrl.Left + 30
                                    ' Enabled = False is the "placed" marker that every scan
                                    ' tests. It also makes triangle30_3 match its own position in
                                    ' the occupancy scan, which is why that scan excludes its
                                    ' name.
                                    triangle30_3.Enabled = False
                                    ' The loops keep running after a match, so later names are
                                    ' still tested, now against the snapped position.
                                    trg1 = 1


                                Else
                                    ' A wrong colour sends the tile back to triangle30_2's
                                    ' position. Exit Sub then skips the form, the counter and the
                                    ' later placements.
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left


                                    Exit Sub


                                End If
                            End If
                        End If
                    End If
                Next


            Next

        Next

        ' This scan runs only after a snap. It looks for a placed tile exactly 30 px to the right
        ' on the same row and reads that tile's "g" edge. A tile snapped at (120, 230) needs a
        ' neighbour at (120, 260).
        If trg1 = 1 Then
            For c = 1 To 61 'construction de toutes les 'trd1'possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' No tolerance applies here: the neighbour's coordinates must
                                ' equal the snapped position offset by exactly 30 px.
                                If triangle30_3.Left + 30 = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                    ' For a "g" edge, colours 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Rejecting here also sets Enabled back to True, undoing
                                        ' the snap's "placed" marker so the tile can be dragged
                                        ' again. trg1 stays 1, but Exit Sub stops before the form
                                        ' or the counter is reached.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True


                                        Exit Sub


                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next
        End If
        ' Same pattern for the tile directly below: its Top must be exactly 53 px greater and its
        ' Left equal. Its "h" edge accepts colours 3 and 4. A tile at Top 120 needs one at Top
        ' 173.
        If trg1 = 1 Then

            For f = 1 To 61 'construction de toutes les 'trh1'possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle30_3.Top + 53 = ctrl3.Top And triangle30_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True


                                        Exit Sub


                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next
        End If


        ' Occupancy is tested only against tiles whose names end in _1, _3 or _5. This scan runs
        ' whether or not trg1 matched, and an exact overlap undoes the move.
        For h = 1 To 61 'vérifier qu'aucun triangle posé n'occupe déjà cet emplacement:
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle30_3 is itself an odd-numbered tile and, once snapped, is
                            ' disabled at this exact spot. Without the name test it would always
                            ' match itself and bounce back.
                            If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                ' Re-enabling and returning to triangle30_2's spot reverses the
                                ' snap. Exit Sub means no form opens and the counter does not
                                ' move.
                                triangle30_3.Enabled = True
                                triangle30_3.Top = triangle30_2.Top
                                triangle30_3.Left = triangle30_2.Left
                                triangle30_3.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next

            Next
        Next

        ' A new calculseul instance is created for each successful drop. Show is non-modal, so the
        ' label assignments after it still run and fill the visible form.
        If trg1 = 1 Then
            Dim calcseul As calculseul = New calculseul
            calcseul.Show()
            ' operation selects the sign: 1 is +, 2 is -, 3 is x, 4 is :. Any other value leaves
            ' row 1's number and sign labels as calculseul sets them.
            If operation = 1 Then

                calcseul.chiffre1.Text = chiffre2d
                calcseul.chiffre2.Text = chiffre1g
                calcseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' The larger number goes first. With chiffre2d = 7 and chiffre1g = 4 the row shows
                ' 7 - 4. With 3 it shows 4 - 3. On a tie, chiffre1g comes first.
                If chiffre2d > chiffre1g Then

                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d


                End If
                calcseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and Int(2 * Rnd() + 1) yields 1 or 2. Rnd =
                ' 0.3 gives Int(1.6) = 1, and Rnd = 0.8 gives Int(2.6) = 2. So the two factors
                ' appear in random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g

                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d

                End If
                calcseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then

                        calcseul.chiffre1.Text = chiffre2d
                        calcseul.chiffre2.Text = chiffre1g
                    Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d


                End If
                calcseul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's "g" number (chiffre3g) with this tile's right
            ' number chiffre1d, and applies the same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcseul.chiffre3.Text = chiffre3g
                    calcseul.chiffre4.Text = chiffre1d
                    calcseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g


                    End If
                    calcseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d


                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g


                    End If
                    calcseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                            calcseul.chiffre3.Text = chiffre3g
                            calcseul.chiffre4.Text = chiffre1d
                        Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g


                    End If
                    calcseul.signe2.Text = ":"

                End If

            End If
            ' Row 3 pairs the lower neighbour's "h" number (chiffre4h) with this tile's bottom
            ' number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    calcseul.chiffre5.Text = chiffre4h
                    calcseul.chiffre6.Text = chiffre1b
                    calcseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h

                    End If
                    calcseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b


                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h


                    End If
                    calcseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h


                    End If
                    calcseul.signe3.Text = ":"

                End If

            End If
            ' A missing neighbour turns its row into "/" markers, and the answer box is disabled
            ' so it takes no input.
            If trd1 = 0 Then
                calcseul.chiffre3.Text = "/"
                calcseul.chiffre4.Text = "/"
                calcseul.resultat2.Text = "/"
                calcseul.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calcseul.chiffre5.Text = "/"
                calcseul.chiffre6.Text = "/"
                calcseul.resultat3.Text = "/"
                calcseul.resultat3.Enabled = False
            End If
            ' The total is blanked only when both extra rows are missing, so a row-1-only drop has
            ' nothing to sum.
            If trd1 = 0 And trh1 = 0 Then
                calcseul.total.Text = "/"
                calcseul.total.Enabled = False


            End If

            ' When chiffremultiple is 1, each shown operand gets a "nombrechiffre x" prefix (for
            ' example "3 x"). m1/m2 are always filled here; m3–m6 are filled only for rows that
            ' exist.
            If chiffremultiple = 1 Then
                calcseul.m1.Text = nombrechiffre & " x"
                calcseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcseul.m3.Text = nombrechiffre & " x"
                    calcseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcseul.m5.Text = nombrechiffre & " x"
                    calcseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Tried only when no left-hand anchor matched. Here triangle30_3 goes to the left of the
        ' anchor, so the target is anchor.Left - 30 and the anchor's "g" edge is read.
        If trg1 = 0 Then


            For a = 1 To 61 'construction de toutes les 'trg2'possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                    couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                    couleur_triangle()
                                    ' For an anchor at (120, 200) the slot is (120, 170). A drop
                                    ' at (115, 178) differs by -5 and 8 and snaps there.
                                    If triangle30_3.Top - ctrl.Top <= 10 And triangle30_3.Top - ctrl.Top >= -10 And triangle30_3.Left - (ctrl.Left - 30) <= 10 And triangle30_3.Left - (ctrl.Left - 30) >= -10 Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                            chiffrage()
                                            chiffre2g = chiffreg
                                            triangle30_3.Top = ctrl.Top
                                            triangle30_3.Left = ctrl.Left - 30
                                            triangle30_3.Enabled = False
                                            trg2 = 1
                                            ' gauche is not among the flags cleared at the top of
                                            ' this handler, so it keeps its value after this drop.
                                            gauche = 1


                                        Else
                                            triangle30_3.Top = triangle30_2.Top
                                            triangle30_3.Left = triangle30_2.Left


                                        Exit Sub


                                    End If
                                    End If
                                End If
                            End If
                        Next


                    Next

            Next
            ' The second neighbour is looked for on the far side, exactly 30 px to the left of the
            ' snapped tile. Its "d" edge must be colour 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 'construction de toutes les 'trd2'possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle30_3.Left - 30 = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle30_3.Top = triangle30_2.Top
                                            triangle30_3.Left = triangle30_2.Left
                                            triangle30_3.Enabled = True


                                            Exit Sub


                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' Below-neighbour scan, identical to the trh1 case: Top + 53, same Left, "h" edge with
            ' colour 3 or 4.
            If trg2 = 1 Then

                For f = 1 To 61 'construction de toutes les 'trh2'possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle30_3.Top + 53 = ctrl3.Top And triangle30_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle30_3.Top = triangle30_2.Top
                                            triangle30_3.Left = triangle30_2.Left
                                            triangle30_3.Enabled = True


                                            Exit Sub


                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' Same occupancy rule as before. If trg2 did not match, the tile is still at its drop
            ' position, and only an exact overlap triggers the return.
            For h = 1 To 61 'vérifier qu'aucun triangle posé n'occupe déjà cet emplacement:
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                    triangle30_3.Enabled = True
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left
                                    triangle30_3.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next

                Next
            Next
            ' The pairs mirror the first form: the anchor's "g" number goes with chiffre1d, the
            ' left neighbour's chiffre3d with chiffre1g, and the lower neighbour with chiffre1b.
            If trg2 = 1 Then
                Dim calcseul1 As calculseul = New calculseul
                calcseul1.Show()
                If operation = 1 Then

                    calcseul1.chiffre1.Text = chiffre2g
                    calcseul1.chiffre2.Text = chiffre1d
                    calcseul1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first ordering again. For example, chiffre2g = 2 against chiffre1d =
                    ' 9 displays 9 - 2.
                    If chiffre2g > chiffre1d Then

                            calcseul1.chiffre1.Text = chiffre2g
                            calcseul1.chiffre2.Text = chiffre1d
                        Else
                        calcseul1.chiffre1.Text = chiffre1d
                        calcseul1.chiffre2.Text = chiffre2g


                    End If
                    calcseul1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul1.chiffre1.Text = chiffre2g
                        calcseul1.chiffre2.Text = chiffre1d

                    Else
                        calcseul1.chiffre1.Text = chiffre1d
                        calcseul1.chiffre2.Text = chiffre2g

                    End If
                    calcseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                            calcseul1.chiffre1.Text = chiffre2g
                            calcseul1.chiffre2.Text = chiffre1d
                        Else
                        calcseul1.chiffre1.Text = chiffre1d
                        calcseul1.chiffre2.Text = chiffre2g


                    End If
                    calcseul1.signe1.Text = ":"
                End If
                ' Row 2 is filled only when a left neighbour matched in the trd2 scan.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcseul1.chiffre3.Text = chiffre3d
                        calcseul1.chiffre4.Text = chiffre1g
                        calcseul1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcseul1.chiffre3.Text = chiffre3d
                            calcseul1.chiffre4.Text = chiffre1g
                        Else
                            calcseul1.chiffre3.Text = chiffre1g
                            calcseul1.chiffre4.Text = chiffre3d


                        End If
                        calcseul1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcseul1.chiffre3.Text = chiffre3d
                            calcseul1.chiffre4.Text = chiffre1g

                        Else
                            calcseul1.chiffre3.Text = chiffre1g
                            calcseul1.chiffre4.Text = chiffre3d

                        End If
                        calcseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                                calcseul1.chiffre3.Text = chiffre3d
                                calcseul1.chiffre4.Text = chiffre1g
                            Else
                            calcseul1.chiffre3.Text = chiffre1g
                            calcseul1.chiffre4.Text = chiffre3d


                        End If
                        calcseul1.signe2.Text = ":"

                    End If

                End If
                ' chiffre4h is shared with the trh1 path. Here it holds the value written by the
                ' trh2 scan in this same call.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcseul1.chiffre5.Text = chiffre4h
                        calcseul1.chiffre6.Text = chiffre1b
                        calcseul1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcseul1.chiffre5.Text = chiffre4h
                            calcseul1.chiffre6.Text = chiffre1b
                        Else
                            calcseul1.chiffre5.Text = chiffre1b
                            calcseul1.chiffre6.Text = chiffre4h

                        End If
                        calcseul1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcseul1.chiffre5.Text = chiffre4h
                            calcseul1.chiffre6.Text = chiffre1b

                        Else
                            calcseul1.chiffre5.Text = chiffre1b
                            calcseul1.chiffre6.Text = chiffre4h

                        End If
                        calcseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                                calcseul1.chiffre5.Text = chiffre4h
                                calcseul1.chiffre6.Text = chiffre1b
                            Else
                            calcseul1.chiffre5.Text = chiffre1b
                            calcseul1.chiffre6.Text = chiffre4h


                        End If
                        calcseul1.signe3.Text = ":"

                    End If

                End If
                ' Same "/" blanking and disabling rules as the first form, now driven by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calcseul1.chiffre3.Text = "/"
                    calcseul1.chiffre4.Text = "/"
                    calcseul1.resultat2.Text = "/"
                    calcseul1.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcseul1.chiffre5.Text = "/"
                    calcseul1.chiffre6.Text = "/"
                    calcseul1.resultat3.Text = "/"
                    calcseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcseul1.total.Text = "/"
                    calcseul1.total.Enabled = False

                End If

                ' Prefix labels follow the same rule: m1/m2 unconditionally, m3–m6 only for
                ' matched rows.
                If chiffremultiple = 1 Then
                    calcseul1.m1.Text = nombrechiffre & " x"
                    calcseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcseul1.m3.Text = nombrechiffre & " x"
                        calcseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcseul1.m5.Text = nombrechiffre & " x"
                        calcseul1.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' The vertical placement is tried only if neither horizontal one matched. The anchor must
        ' sit about 53 px below the tile, and its "h" edge is read.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 'construction de toutes les 'trg3'possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test is on Top - anchor.Top + 53. For an anchor at (300,
                                ' 200), a drop at (250, 205) gives 3 and 5, both within ±10, so it
                                ' snaps.
                                If triangle30_3.Top - ctrl.Top + 53 <= 10 And triangle30_3.Top - ctrl.Top + 53 >= -10 And triangle30_3.Left - ctrl.Left <= 10 And triangle30_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the tile exactly 53 px above the anchor,
                                        ' at (247, 200) in the example, so the neighbour scans can
                                        ' use strict equality.
                                        triangle30_3.Top = ctrl.Top - 53
                                        triangle30_3.Left = ctrl.Left
                                        triangle30_3.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next


                Next
            Next

            ' Looks for a placed tile exactly 30 px to the left; its "d" edge accepts colours 1 or
            ' 4.
            If trg3 = 1 Then
            For c = 1 To 61 'construction de toutes les 'trd3'possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                couleur_triangle()
                                If triangle30_3.Left - 30 = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1

                                    Else
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True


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

                ' Looks for a placed tile exactly 30 px to the right; its "g" edge accepts colours
                ' 2 or 4. A match here sets the same trd3 flag as the left-hand scan.
                For f = 1 To 61 'construction de tous les voisins de droite possibles pour savoir si le triangle déplacé ici (virtuellement) pourrait trouver sa place:
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle30_3.Left + 30 = ctrl3.Left And triangle30_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle30_3.Top = triangle30_2.Top
                                            triangle30_3.Left = triangle30_2.Left
                                            triangle30_3.Enabled = True


                                            Exit Sub


                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' The occupancy check comes after the neighbour scans and before the form, so an
            ' overlap cancels the move with no form and no count.
            For h = 1 To 61 'vérifier qu'aucun triangle posé n'occupe déjà cet emplacement:
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                    triangle30_3.Enabled = True
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left
                                    triangle30_3.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next

                Next
            Next
            ' Row 1 pairs the lower anchor's chiffre2h with this tile's bottom number chiffre1b,
            ' using the same per-operation ordering.
            If trg3 = 1 Then
                Dim calcseul As calculseul = New calculseul
                calcseul.Show()
                If operation = 1 Then

                    calcseul.chiffre1.Text = chiffre2h
                    calcseul.chiffre2.Text = chiffre1b
                    calcseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then

                            calcseul.chiffre1.Text = chiffre2h
                            calcseul.chiffre2.Text = chiffre1b
                        Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h


                    End If
                    calcseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul.chiffre1.Text = chiffre2h
                        calcseul.chiffre2.Text = chiffre1b

                    Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h

                    End If
                    calcseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                            calcseul.chiffre1.Text = chiffre2h
                            calcseul.chiffre2.Text = chiffre1b
                        Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h


                    End If
                    calcseul.signe1.Text = ":"
                End If
                ' Row 2 for this placement reads chiffre3d together with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcseul.chiffre3.Text = chiffre3d
                        calcseul.chiffre4.Text = chiffre1g
                        calcseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d


                        End If
                        calcseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g

                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d

                        End If
                        calcseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                                calcseul.chiffre3.Text = chiffre3d
                                calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d


                        End If
                        calcseul.signe2.Text = ":"

                    End If

                End If
            If trh3 = 1 Then
                If operation = 1 Then

                    calcseul.chiffre5.Text = chiffre4h
                    calcseul.chiffre6.Text = chiffre1b
                    calcseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h

                    End If
                    calcseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b

                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h

                    End If
                    calcseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h


                    End If
                    calcseul.signe3.Text = ":"

                End If

            End If
            ' Unmatched rows are blanked and their answer boxes disabled, as in the other two
            ' forms.
            If trd3 = 0 Then
                calcseul.chiffre3.Text = "/"
                calcseul.chiffre4.Text = "/"
                calcseul.resultat2.Text = "/"
                calcseul.resultat2.Enabled = False

            End If
            If trh3 = 0 Then
                calcseul.chiffre5.Text = "/"
                calcseul.chiffre6.Text = "/"
                calcseul.resultat3.Text = "/"
                calcseul.resultat3.Enabled = False
            End If
            If trd3 = 0 And trh3 = 0 Then
                calcseul.total.Text = "/"
                calcseul.total.Enabled = False

            End If

            ' nombrechiffre prefixes are added for row 1 and for each row that is flagged.
            If chiffremultiple = 1 Then
                calcseul.m1.Text = nombrechiffre & " x"
                calcseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcseul.m3.Text = nombrechiffre & " x"
                        calcseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcseul.m5.Text = nombrechiffre & " x"
                        calcseul.m6.Text = nombrechiffre & " x"
                    End If
            End If
            End If

            End If
        ' This line is reached only when no Exit Sub fired, so the counter rises by one per drop
        ' that survives the colour and occupancy checks, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' With no anchor in range, the tile returns to triangle30_2's position. Enabled is not
        ' touched here, so it keeps whatever state it had before the drop.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle30_3.Top = triangle30_2.Top
            triangle30_3.Left = triangle30_2.Left

        End If

    End Sub

End Class
