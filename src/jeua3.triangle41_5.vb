' Decides where the dragged tile triangle41_5 may land among the locked tiles of Panel1, and turns
' an accepted drop into an arithmetic exercise. Tiles are found by building names such as
' triangle7_4 and scanning Panel1.Controls. An edge's colour code comes from setting couleur1 and
' calling couleur_triangle, and its number from setting chiffre and calling chiffrage. Each pass
' finds an anchor, snaps and locks the tile, looks for more touching tiles and rejects an exact
' overlap, then fills a calculseul window with one row per matched edge. The trg, trd and trh
' flags and the chiffre fields carry results between these stages.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of triangle41_5. Button 2 swaps it for triangle41_6, and the rest of the
    ''' handler does not run. Button 1 ends the drag. The tile is then tried in up to three passes,
    ''' each running only if the earlier ones found no anchor: a placed tile to its left, then one
    ''' to its right, then one below it. On success the tile is snapped and locked with Enabled =
    ''' False, the counter goes up by one, and an exercise window opens. Any rejection sends the
    ''' tile back to triangle41_2's position.
    ''' </summary>
    Private Sub triangle41_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_5.MouseUpEvent
        ' This swap does no placement check and moves neither tile. _mouseDown is not cleared on
        ' this path, because the handler exits before the button 1 test.
        If e.button = 2 Then
            triangle41_5.Visible = False
            triangle41_6.Visible = True
            ' BringToFront puts triangle41_6 above any overlapping sibling controls in Panel1's
            ' z-order.
            triangle41_6.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for button value 1. Any other value except 2 still reaches
        ' the placement logic below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These nine flags are form fields that keep their values between releases, so they are
        ' zeroed on every release. trgN records that pass N found an anchor, trdN that it found a
        ' side neighbour, and trhN that it found a tile below. The later stages test only these
        ' flags to know which passes and exercise rows apply.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on the dragged tile's own edges: 5 on its left edge (g), 1 on its right
        ' edge (d) and 1 on its bottom (b). In the exercise, each is paired with the number on the
        ' touching edge of the tile it meets.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 1


        ' Pass 1 looks for an anchor on the left. Only names ending in _2, _4 or _6 are built, so
        ' triangle41_5 is never taken as its own anchor. All 183 built names are each compared
        ' against every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A locked tile (Enabled = False) counts as placed. It must also have its
                        ' Top above socle1.Top minus triangle1_1's height. Tiles within one
                        ' tile-height of socle1, and anything lower, are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_4 gives coul7_4d. The final letter picks which edge of the
                            ' candidate is asked about, here its right edge (d). couleur is tested
                            ' after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Accepts a drop within 10 pixels on each axis of the slot 30 pixels
                            ' right of the candidate. Example: a candidate at Left 200, Top 100
                            ' and a drop at Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5.
                            ' The tile then snaps to Left 230, Top 100.
                            If triangle41_5.Top - ctrl.Top <= 10 And triangle41_5.Top - ctrl.Top >= -10 And triangle41_5.Left - (ctrl.Left + 30) <= 10 And triangle41_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only codes 2 and 4 on the anchor's right edge accept the tile.
                                ' Any other code on a candidate inside the snap range returns the
                                ' tile at once, and the scan of the remaining candidates stops.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage is called with chiffre naming the same edge, and
                                    ' the number it leaves in chiffred is kept as chiffre2d for
                                    ' the first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping copies the anchor's Top and its Left plus 30. The
                                    ' neighbour and overlap scans below then compare against these
                                    ' aligned values with exact equality.
                                    triangle41_5.Top = ctrl.Top
                                    triangle41_5.Left = ctrl.Left + 30

                                    ' Locking marks the tile as placed for later drops. Because of
                                    ' this, the rejection paths further down set Enabled back to
                                    ' True before returning the tile.
                                    triangle41_5.Enabled = False
                                    trg1 = 1


                                Else
                                    ' A close candidate with an unaccepted colour ends the handler
                                    ' without opening an exercise or changing the counter.
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next ctrl
            Next b
        Next a



        ' Runs only after pass 1 has snapped the tile, so its Left and Top are already final for
        ' the exact comparisons.
        If trg1 = 1 Then

            '--------------- DEPART DE LA GAUCHE VERS LA DROITE
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' A side neighbour only has to be locked. Unlike the anchor search, no
                            ' height limit against socle1 applies.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' There is no 10-pixel tolerance here: the neighbour's Left must
                                ' be exactly the tile's Left plus 30 at the same Top. For example,
                                ' a tile at Left 230 meets a neighbour at Left 260. That
                                ' neighbour's left edge (g) is the one read.
                                If triangle41_5.Left + 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 are accepted on a neighbour's left edge.
                                    ' Anything else unlocks and returns the tile, so a drop whose
                                    ' anchor fits but whose other side clashes is refused as a
                                    ' whole.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' The neighbour's number becomes chiffre3g, and trd1 turns
                                        ' on the second exercise row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        triangle41_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl2
                Next d
            Next c


        End If


        ' Looks for a locked tile directly below, 53 pixels lower at the same Left. This runs even
        ' when a right neighbour was already found, so one drop can yield up to three rows.
        If trg1 = 1 Then

            '--------------- DEPART DE L HAUT VERS LAS BAS
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: a tile at Top 247 matches a tile below at Top 300 (247
                                ' + 53) only if both Left values are equal.
                                If triangle41_5.Top + 53 = ctrl3.Top And triangle41_5.Left = ctrl3.Left Then

                                    ' The top edge (h) of the tile below accepts codes 1 to 4. Any
                                    ' other code unlocks and returns the dragged tile.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()


                                        ' chiffre4h is written by the below-checks of both pass 1
                                        ' and pass 2, and feeds the third exercise row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        triangle41_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl3
                Next g
            Next f

        End If

        ' Overlap guard, run whatever pass 1 found. Only names ending in _1, _3 or _5 are scanned.
        ' A locked tile other than triangle41_5 at exactly the same Top and Left unlocks and
        ' returns the dragged tile before any window opens or the counter changes.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then


                                triangle41_5.Enabled = True

                                triangle41_5.Top = triangle41_2.Top
                                triangle41_5.Left = triangle41_2.Left

                                triangle41_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next ctrl4
            Next i
        Next h

        ' Builds the exercise for a pass 1 drop.
        If trg1 = 1 Then
            ' Show does not wait for the window to close, so the handler fills the visible window
            ' afterwards and then goes on to update the counter.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign: 1 for +, 2 for -, 3 for x and 4 for :. For any other
            ' value this row's numbers and sign are not written. In row 1 the anchor's right-edge
            ' number meets the tile's left-edge 5.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the value that compares greater first, so chiffre2d 3 against
                ' chiffre1g 5 shows 5 - 3. With equal values the else branch runs and the display
                ' is the same.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal chance
                ' and chooses the factor order. Randomize first reseeds from the system timer.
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

                ' Division also puts the value that compares greater first, as the dividend.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's left-edge number chiffre3g with the tile's
            ' right-edge number chiffre1d, using the same ordering rules as row 1.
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

            ' Row 3 pairs the lower tile's top-edge number chiffre4h with the tile's bottom number
            ' chiffre1b.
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

            ' A row whose edge met no tile shows "/" in every field, and its result box is
            ' disabled so nothing can be entered there.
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
            ' With neither extra row in use, the total box is disabled too, leaving row 1 as the
            ' only answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each row in use get nombrechiffre
            ' followed by " x". The m labels of unused rows are not written.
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


        ' Pass 2 runs only when pass 1 found no anchor. It looks for an anchor on the right and
        ' reads that tile's left edge (g).
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target slot is 30 pixels left of the candidate. A candidate
                                ' at Left 300, Top 100 accepts a drop at Left 265, Top 108 (265 -
                                ' 270 = -5, 108 - 100 = 8) and snaps the tile to Left 270, Top
                                ' 100.
                                If triangle41_5.Top - ctrl.Top <= 10 And triangle41_5.Top - ctrl.Top >= -10 And triangle41_5.Left - (ctrl.Left - 30) <= 10 And triangle41_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 1 and 4 accept on the anchor's left edge, the same set
                                    ' pass 1 accepts for a neighbour's left edge.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle41_5.Top = ctrl.Top
                                        triangle41_5.Left = ctrl.Left - 30

                                        triangle41_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1


                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                Next b
            Next a

            ' Runs only after pass 2 snapped the tile.
            If trg2 = 1 Then

                '--------------- DEPART DE LA GAUCHE VERS LA DROITE
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' With the anchor on the right, the side neighbour is sought
                                    ' on the left: Left exactly 30 less at the same Top. Its right
                                    ' edge (d) is read, and codes 2 or 4 are accepted.
                                    If triangle41_5.Left - 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c


            End If


            ' Same below-check as pass 1, setting trh2 and overwriting chiffre4h.
            If trg2 = 1 Then

                '--------------- DEPART DE L HAUT VERS LAS BAS
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle41_5.Top + 53 = ctrl3.Top And triangle41_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f

            End If

            ' Same overlap guard as pass 1, reached only when pass 1 found no anchor.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then


                                    triangle41_5.Enabled = True

                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left

                                    triangle41_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h

            ' Row 1 pairs the anchor's left-edge number chiffre2g with the tile's right-edge
            ' number chiffre1d.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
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

                ' Row 2 pairs the left neighbour's right-edge number chiffre3d with the tile's
                ' left-edge 5 in chiffre1g.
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

                ' Row 3 is built exactly as in pass 1.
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

                ' Blanking and disabling follow the same rules as pass 1, driven by trd2 and trh2.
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
                ' The m labels are filled for the rows in use, as in pass 1.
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

        ' Pass 3 runs only when neither side anchor was found. It looks for an anchor below and
        ' reads that tile's top edge (h).
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The target slot is 53 pixels above the candidate with the same
                                ' Left. Example: a candidate at Top 300, Left 150 and a drop at
                                ' Top 250, Left 155 give 250 - 300 + 53 = 3 and 5. The tile then
                                ' snaps to Top 247, Left 150.
                                If triangle41_5.Top - ctrl.Top + 53 <= 10 And triangle41_5.Top - ctrl.Top + 53 >= -10 And triangle41_5.Left - ctrl.Left <= 10 And triangle41_5.Left - ctrl.Left >= -10 Then
                                    ' Any code from 1 to 4 on the anchor's top edge accepts the
                                    ' tile, the same set the below-checks of passes 1 and 2 use.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle41_5.Top = ctrl.Top - 53
                                        triangle41_5.Left = ctrl.Left

                                        triangle41_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                Next b
            Next a

            ' Both side neighbours are looked for in this pass, and either one sets trd3. No
            ' tile-below check follows, since the anchor already occupies that position.
            If trg3 = 1 Then

                '--------------- DEPART DE LA GAUCHE VERS LA DROITE
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Neighbour on the left: Left exactly 30 less at the same Top,
                                    ' right edge (d), codes 2 or 4.
                                    If triangle41_5.Left - 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c

            End If

            If trg3 = 1 Then

                '--------------- DEPART DE LA DROITE VERS LA GAUCHE
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    ' Neighbour on the right: Left exactly 30 more at the same
                                    ' Top, left edge (g), codes 1 or 4. Its number goes to
                                    ' chiffre3g, and the same trd3 flag is set.
                                    If triangle41_5.Left + 30 = ctrl3.Left And triangle41_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f

            End If

            ' Overlap guard again, run after pass 3 whether or not it found an anchor.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then

                                    triangle41_5.Enabled = True

                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left

                                    triangle41_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h

            ' Row 1 pairs the anchor's top-edge number chiffre2h with the tile's bottom number
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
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

                ' Row 2 is filled from chiffre3d and chiffre1g whenever trd3 is 1.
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

                ' Blanking and disabling follow the same rules as in the other passes, driven by
                ' trd3 and trh3.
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

        ' The three passes are mutually exclusive, so compteurtriangle rises by exactly one per
        ' accepted drop, and only when no rejection path has exited first. compteur then shows the
        ' new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No pass found an anchor. The tile was never locked, so it is still enabled as it goes
        ' back to triangle41_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle41_5.Top = triangle41_2.Top
            triangle41_5.Left = triangle41_2.Left

        End If
    End Sub

End Class
