' Handles the mouse release on one draggable triangle tile in Panel1 and decides whether the tile
' locks next to tiles that are already placed. If it locks, a calculseul form opens with the sum
' for each edge that touches a neighbour. Three placement modes are tried in a fixed order. Each
' mode snaps the tile to a locked odd-numbered tile inside a 10-pixel window: 30 pixels to its
' right, 30 to its left, or 53 below it. It then checks the tile's two other edges for exact
' neighbours. Values pass through shared fields: couleur1 and chiffre are set before
' couleur_triangle and chiffrage run, and couleur, chiffred, chiffreg and chiffreb are read
' afterwards. A colour mismatch, or landing on a locked even-numbered tile, sends the tile back to
' triangle25_1's position. A successful lock raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The drop position of triangle25_2 and shared fields of the form are the only inputs here;
    ''' sender is never read.
    ''' </summary>
    Private Sub triangle25_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_2.MouseUpEvent
        ' Button 2 hides this tile and shows triangle25_3 in front. The placement checks below do
        ' not run for triangle25_2 after this swap.
        If e.button = 2 Then
            triangle25_2.Visible = False
            triangle25_3.Visible = True
            triangle25_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag. Any button value other than 2 still falls through to
        ' the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine edge flags restart at 0 on every release, so a previous drop's flags never
        ' carry over. trg1, trg2 and trg3 record which mode locked the tile; the trd and trh flags
        ' record which of the two extra edges were found in that mode. The chiffre fields are not
        ' reset, but they are only displayed when their flag is set.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixes the tile's own three edge numbers: 9 for its g edge, 4 for its d edge and 9 for
        ' its h edge. Every operand pair shown later combines one of these with the number a
        ' neighbour reports for the touching edge.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 9

        '*************************calcul gauchehaut mobile
        For a = 1 To 61
            ' a from 1 to 61 and b in 1, 3, 5 build names such as triangle7_3, so this scan only
            ' considers odd-suffixed tiles, 183 names in all.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each generated name is compared against every control in Panel1. A name with no
                ' matching control simply finds nothing.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only locked tiles (Enabled = False) count as neighbours, and the drop
                        ' must lie above socle1.Top minus one tile height. For example, with
                        ' socle1.Top at 500 and a tile height of 53, Top must be under 447.
                        If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle7_3 yields the key coul7_3d. The length 12 only caps the
                            ' slice; for these names the slice reaches the end of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 is handed over through shared state, and couleur is read
                            ' right after this call. The call runs for every locked odd tile,
                            ' adjacent or not, so couleur is refreshed before each position test.
                            Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****

                            ' Snap window: both offsets from the spot 30 pixels right of the
                            ' neighbour must lie within -10..10. Example: a neighbour at Top 200,
                            ' Left 110 and a drop at Top 205, Left 142 give offsets of 5 and 142 -
                            ' 140 = 2, so the tile snaps to Top 200, Left 140.
                            If triangle25_2.Top - ctrl.Top <= 10 And triangle25_2.Top - ctrl.Top >= -10 And triangle25_2.Left - (ctrl.Left + 30) <= 10 And triangle25_2.Left - (ctrl.Left + 30) >= -10 Then '30 30
                                ' A d key accepts only couleur 1 or 4. Any other value on an
                                ' adjacent tile rejects the drop outright rather than moving on to
                                ' the next mode.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre carries the same key into chiffrage. The result is
                                    ' then read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage() '************************SOUSPROGRAMME***CALCUL********
                                    ' Kept as chiffre2d for row 1 of the form, where it is paired
                                    ' with the tile's g number (9).
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset lets the follow-up scans below
                                    ' use strict equality instead of a tolerance window.
                                    triangle25_2.Top = ctrl.Top
                                    triangle25_2.Left = ctrl.Left + 30

                                    ' Disabled is the locked state this handler looks for in other
                                    ' tiles, so from here on the tile itself counts as placed.
                                    triangle25_2.Enabled = False
                                    ' trg1 selects the first mode. It stops the second and third
                                    ' modes from running, and it later raises the counter.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile returns to triangle25_1's
                                    ' position and the handler ends, so neither the other modes
                                    ' nor the counter are reached.
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next

        ' The tile now sits at an exact spot. Look for a locked odd tile exactly 30 pixels to its
        ' right on the same row; that tile's g number is paired with the tile's d number (4).
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    ' The same 183 odd names are rebuilt. The exact position test below, not the
                    ' loop bounds, picks the one neighbour that matters.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****

                                ' Exact match: after a snap to Top 200, Left 140, only a tile at
                                ' Top 200, Left 170 qualifies.
                                If triangle25_2.Left + 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then '30 30
                                    ' A g key needs couleur 3 or 4. A mismatch here undoes the
                                    ' lock: the tile is re-enabled and moved back even though trg1
                                    ' is already set, and the handler exits before any form opens.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage() '************************SOUSPROGRAMME***CALCUL********
                                        ' chiffreg from chiffrage becomes chiffre3g, the neighbour
                                        ' operand for row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        triangle25_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Same pattern for the tile directly above, found through its b key: a locked odd tile
        ' whose Top is 53 less and whose Left is equal.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****

                                ' With the tile at Top 200, Left 140, the tile above must sit at
                                ' exactly Top 147, Left 140.
                                If triangle25_2.Top - 53 = ctrl3.Top And triangle25_2.Left = ctrl3.Left Then '31 30
                                    ' A b key needs couleur 2 or 4. A mismatch unlocks and returns
                                    ' the tile, as in the previous scan.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage() '************************SOUSPROGRAMME***CALCUL********
                                        ' chiffreb becomes chiffre4b, which row 3 pairs with the
                                        ' tile's h number (9).
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        triangle25_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against even-suffixed tiles (2, 4, 6): if a locked one already sits at
        ' exactly the tile's Top and Left, the drop is undone. The check runs even when trg1 is 0,
        ' in which case the unsnapped drop position is compared.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself. Once locked,
                            ' triangle25_2 is disabled, has an even suffix and sits at its own
                            ' position, so without this test it would always collide.
                            If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                triangle25_2.Enabled = True
                                triangle25_2.Top = triangle25_1.Top
                                triangle25_2.Left = triangle25_1.Left
                                triangle25_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' A first-mode lock opens a new calculseul form. Row 1 pairs chiffre2d with chiffre1g; row
        ' 2 appears only if trd1 is set, and row 3 only if trh1 is set.
        If trg1 = 1 Then
            ' Each drop creates its own form instance. Its fields are filled after Show, on the
            ' already visible form.
            Dim form6ctrl As New calculseul
            form6ctrl.Show()

            ' operation picks the sign. 1 adds in a fixed order, 2 and 4 put the operand that wins
            ' the > test first, and 3 multiplies in a random order. Any other value leaves row 1
            ' as the form created it.
            If operation = 1 Then
                form6ctrl.chiffre1.Text = chiffre2d
                form6ctrl.chiffre2.Text = chiffre1g
                form6ctrl.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d is 4 against the tile's 9. 4 > 9 is false, so the row reads 9
                ' - 4. On a tie the tile's own number goes first.
                If chiffre2d > chiffre1g Then
                    form6ctrl.chiffre1.Text = chiffre2d
                    form6ctrl.chiffre2.Text = chiffre1g
                Else
                    form6ctrl.chiffre1.Text = chiffre1g
                    form6ctrl.chiffre2.Text = chiffre2d
                End If
                form6ctrl.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) is 1 or 2 because
                ' Rnd returns at least 0 and less than 1; a 1 puts the neighbour's number first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    form6ctrl.chiffre1.Text = chiffre2d
                    form6ctrl.chiffre2.Text = chiffre1g
                Else
                    form6ctrl.chiffre1.Text = chiffre1g
                    form6ctrl.chiffre2.Text = chiffre2d
                End If
                form6ctrl.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    form6ctrl.chiffre1.Text = chiffre2d
                    form6ctrl.chiffre2.Text = chiffre1g
                Else
                    form6ctrl.chiffre1.Text = chiffre1g
                    form6ctrl.chiffre2.Text = chiffre2d
                End If
                form6ctrl.signe1.Text = ":"
            End If

            ' Row 2 applies the same sign and order rules to chiffre3g against the tile's d
            ' number, chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    form6ctrl.chiffre3.Text = chiffre3g
                    form6ctrl.chiffre4.Text = chiffre1d
                    form6ctrl.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form6ctrl.chiffre3.Text = chiffre3g
                        form6ctrl.chiffre4.Text = chiffre1d
                    Else
                        form6ctrl.chiffre3.Text = chiffre1d
                        form6ctrl.chiffre4.Text = chiffre3g
                    End If
                    form6ctrl.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form6ctrl.chiffre3.Text = chiffre3g
                        form6ctrl.chiffre4.Text = chiffre1d
                    Else
                        form6ctrl.chiffre3.Text = chiffre1d
                        form6ctrl.chiffre4.Text = chiffre3g
                    End If
                    form6ctrl.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form6ctrl.chiffre3.Text = chiffre3g
                        form6ctrl.chiffre4.Text = chiffre1d
                    Else
                        form6ctrl.chiffre3.Text = chiffre1d
                        form6ctrl.chiffre4.Text = chiffre3g
                    End If
                    form6ctrl.signe2.Text = ":"
                End If
            End If

            ' Row 3 applies the same rules to chiffre4b against the tile's h number, chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    form6ctrl.chiffre5.Text = chiffre4b
                    form6ctrl.chiffre6.Text = chiffre1h
                    form6ctrl.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        form6ctrl.chiffre5.Text = chiffre4b
                        form6ctrl.chiffre6.Text = chiffre1h
                    Else
                        form6ctrl.chiffre5.Text = chiffre1h
                        form6ctrl.chiffre6.Text = chiffre4b
                    End If
                    form6ctrl.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form6ctrl.chiffre5.Text = chiffre4b
                        form6ctrl.chiffre6.Text = chiffre1h
                    Else
                        form6ctrl.chiffre5.Text = chiffre1h
                        form6ctrl.chiffre6.Text = chiffre4b
                    End If
                    form6ctrl.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        form6ctrl.chiffre5.Text = chiffre4b
                        form6ctrl.chiffre6.Text = chiffre1h
                    Else
                        form6ctrl.chiffre5.Text = chiffre1h
                        form6ctrl.chiffre6.Text = chiffre4b
                    End If
                    form6ctrl.signe3.Text = ":"
                End If
            End If

            ' A missing edge is shown as "/" and its result box is disabled, so the form only
            ' accepts answers for pairs that exist.
            If trd1 = 0 Then
                form6ctrl.chiffre3.Text = "/"
                form6ctrl.chiffre4.Text = "/"
                form6ctrl.resultat2.Text = "/"
                form6ctrl.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                form6ctrl.chiffre5.Text = "/"
                form6ctrl.chiffre6.Text = "/"
                form6ctrl.resultat3.Text = "/"
                form6ctrl.resultat3.Enabled = False
            End If

            ' With neither extra edge there is nothing to total, so total is blanked and disabled
            ' as well.
            If trd1 = 0 And trh1 = 0 Then
                form6ctrl.total.Text = "/"
                form6ctrl.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed by "
            ' x". Rows 2 and 3 get it only when their edges were found.
            If chiffremultiple = 1 Then
                form6ctrl.m1.Text = nombrechiffre & " x"
                form6ctrl.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form6ctrl.m3.Text = nombrechiffre & " x"
                    form6ctrl.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form6ctrl.m5.Text = nombrechiffre & " x"
                    form6ctrl.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second mode runs only when the first mode locked nothing. It snaps the tile 30
        ' pixels left of a locked odd tile and reads that tile's g key.
        If trg1 = 0 Then
            '*************************calcul gauche mobile
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The same height limit as in the first mode applies to this snap.
                            If ctrl.Enabled = False And triangle25_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****

                                ' The window is centred on ctrl.Left - 30. A neighbour at Left 110
                                ' puts the target at Left 80, so a drop at Left 88 (offset 8) is
                                ' accepted and one at Left 95 (offset 15) is not.
                                If triangle25_2.Top - ctrl.Top <= 10 And triangle25_2.Top - ctrl.Top >= -10 And triangle25_2.Left - (ctrl.Left - 30) <= 10 And triangle25_2.Left - (ctrl.Left - 30) >= -10 Then '31 30
                                    ' A g key needs couleur 3 or 4. A mismatch on an adjacent tile
                                    ' returns the tile and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage() '************************SOUSPROGRAMME***CALCUL*******************
                                        ' chiffreg becomes chiffre2g, which row 1 pairs with the
                                        ' tile's d number (4).
                                        chiffre2g = chiffreg

                                        triangle25_2.Top = ctrl.Top
                                        triangle25_2.Left = ctrl.Left - 30
                                        triangle25_2.Enabled = False
                                        ' trg2 keeps the third mode from running and later raises
                                        ' the counter.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' First extra edge in this mode: a locked odd tile exactly 30 pixels further left,
            ' read through its d key, which needs couleur 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****

                                    ' After a snap to Top 200, Left 80, the left neighbour must
                                    ' sit at exactly Top 200, Left 50.
                                    If triangle25_2.Left - 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then '30 30
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage() '************************SOUSPROGRAMME***CALCUL********
                                            ' chiffred becomes chiffre3d for row 2, paired with
                                            ' the tile's g number (9).
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same above-neighbour rule as in the first mode: Top 53 less, equal Left, b key,
            ' couleur 2 or 4. It writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****

                                    ' With the tile at Top 200, Left 80, the tile above must sit
                                    ' at exactly Top 147, Left 80.
                                    If triangle25_2.Top - 53 = ctrl3.Top And triangle25_2.Left = ctrl3.Left Then '31 30
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage() '************************SOUSPROGRAMME***CALCUL********
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the first mode, now made against the second mode's snapped
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                    triangle25_2.Enabled = True
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    triangle25_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Builds the form as in the first mode, but row 1 pairs chiffre2g with chiffre1d, and
            ' row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim form6ctrl As New calculseul
                form6ctrl.Show()
                If operation = 1 Then
                    form6ctrl.chiffre1.Text = chiffre2g
                    form6ctrl.chiffre2.Text = chiffre1d
                    form6ctrl.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2g is 6 against the tile's 4. 6 > 4 holds,
                    ' so the row reads 6 - 4.
                    If chiffre2g > chiffre1d Then
                        form6ctrl.chiffre1.Text = chiffre2g
                        form6ctrl.chiffre2.Text = chiffre1d
                    Else
                        form6ctrl.chiffre1.Text = chiffre1d
                        form6ctrl.chiffre2.Text = chiffre2g
                    End If
                    form6ctrl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form6ctrl.chiffre1.Text = chiffre2g
                        form6ctrl.chiffre2.Text = chiffre1d
                    Else
                        form6ctrl.chiffre1.Text = chiffre1d
                        form6ctrl.chiffre2.Text = chiffre2g
                    End If
                    form6ctrl.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form6ctrl.chiffre1.Text = chiffre2g
                        form6ctrl.chiffre2.Text = chiffre1d
                    Else
                        form6ctrl.chiffre1.Text = chiffre1d
                        form6ctrl.chiffre2.Text = chiffre2g
                    End If
                    form6ctrl.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        form6ctrl.chiffre3.Text = chiffre3d
                        form6ctrl.chiffre4.Text = chiffre1g
                        form6ctrl.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form6ctrl.chiffre3.Text = chiffre3d
                            form6ctrl.chiffre4.Text = chiffre1g
                        Else
                            form6ctrl.chiffre3.Text = chiffre1g
                            form6ctrl.chiffre4.Text = chiffre3d
                        End If
                        form6ctrl.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form6ctrl.chiffre3.Text = chiffre3d
                            form6ctrl.chiffre4.Text = chiffre1g
                        Else
                            form6ctrl.chiffre3.Text = chiffre1g
                            form6ctrl.chiffre4.Text = chiffre3d
                        End If
                        form6ctrl.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form6ctrl.chiffre3.Text = chiffre3d
                            form6ctrl.chiffre4.Text = chiffre1g
                        Else
                            form6ctrl.chiffre3.Text = chiffre1g
                            form6ctrl.chiffre4.Text = chiffre3d
                        End If
                        form6ctrl.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses chiffre4b against chiffre1h, exactly as in the first mode.
                If trh2 = 1 Then
                    If operation = 1 Then
                        form6ctrl.chiffre5.Text = chiffre4b
                        form6ctrl.chiffre6.Text = chiffre1h
                        form6ctrl.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            form6ctrl.chiffre5.Text = chiffre4b
                            form6ctrl.chiffre6.Text = chiffre1h
                        Else
                            form6ctrl.chiffre5.Text = chiffre1h
                            form6ctrl.chiffre6.Text = chiffre4b
                        End If
                        form6ctrl.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form6ctrl.chiffre5.Text = chiffre4b
                            form6ctrl.chiffre6.Text = chiffre1h
                        Else
                            form6ctrl.chiffre5.Text = chiffre1h
                            form6ctrl.chiffre6.Text = chiffre4b
                        End If
                        form6ctrl.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            form6ctrl.chiffre5.Text = chiffre4b
                            form6ctrl.chiffre6.Text = chiffre1h
                        Else
                            form6ctrl.chiffre5.Text = chiffre1h
                            form6ctrl.chiffre6.Text = chiffre4b
                        End If
                        form6ctrl.signe3.Text = ":"
                    End If
                End If
                ' The blanking and multiplier rules mirror the first mode and are driven by trd2
                ' and trh2.
                If trd2 = 0 Then
                    form6ctrl.chiffre3.Text = "/"
                    form6ctrl.chiffre4.Text = "/"
                    form6ctrl.resultat2.Text = "/"
                    form6ctrl.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form6ctrl.chiffre5.Text = "/"
                    form6ctrl.chiffre6.Text = "/"
                    form6ctrl.resultat3.Text = "/"
                    form6ctrl.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form6ctrl.total.Text = "/"
                    form6ctrl.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    form6ctrl.m1.Text = nombrechiffre & " x"
                    form6ctrl.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form6ctrl.m3.Text = nombrechiffre & " x"
                        form6ctrl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form6ctrl.m5.Text = nombrechiffre & " x"
                        form6ctrl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third mode runs only when neither earlier mode locked. The tile snaps 53 pixels
        ' below a locked odd tile, read through its b key.
        If trg1 = 0 And trg2 = 0 Then
            '*************************calcul bas mobile
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****

                                ' 53 is subtracted from the vertical offset before the window
                                ' test. A neighbour at Top 200 and a drop at Top 260 give 260 -
                                ' 200 - 53 = 7; with Left within 10 of the neighbour's Left, the
                                ' tile snaps to Top 253.
                                If triangle25_2.Top - ctrl.Top - 53 <= 10 And triangle25_2.Top - ctrl.Top - 53 >= -10 And triangle25_2.Left - ctrl.Left <= 10 And triangle25_2.Left - ctrl.Left >= -10 Then '31 30
                                    ' A b key needs couleur 2 or 4. A mismatch on an adjacent tile
                                    ' returns the tile and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage() '************************SOUSPROGRAMME***CALCUL********
                                        ' chiffreb becomes chiffre2b, which row 1 pairs with the
                                        ' tile's h number (9).
                                        chiffre2b = chiffreb

                                        ' The snap puts Top exactly 53 below the neighbour with an
                                        ' equal Left, which the side scans below rely on for their
                                        ' strict equality tests.
                                        triangle25_2.Top = ctrl.Top + 53
                                        triangle25_2.Left = ctrl.Left
                                        triangle25_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' First side neighbour in this mode: a locked odd tile 30 pixels to the left, read
            ' through its d key (couleur 1 or 4), into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****


                                    ' After a snap to Top 253, Left 110, the left tile must sit at
                                    ' exactly Top 253, Left 80.
                                    If triangle25_2.Left - 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then '30 30
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage() '************************SOUSPROGRAMME***CALCUL********
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Second side neighbour: a locked odd tile 30 pixels to the right, read through its g
            ' key (couleur 3 or 4).
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle() '********SOUSPROGRAMME***RECUPERATION***COULEUR*****

                                    ' With the tile at Left 110, the right-hand tile must sit at
                                    ' exactly Left 140 on the same Top.
                                    If triangle25_2.Left + 30 = ctrl3.Left And triangle25_2.Top = ctrl3.Top Then '30 30
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage() '************************SOUSPROGRAMME***CALCUL********
                                            ' chiffre4g is set only in this mode, for row 3
                                            ' against the tile's d number (4).
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check again, made against the third mode's snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                    triangle25_2.Enabled = True
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    triangle25_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d. trd3 and trh3 decide which extra rows appear.
            If trg3 = 1 Then
                Dim form6ctrl As New calculseul
                form6ctrl.Show()
                If operation = 1 Then
                    form6ctrl.chiffre1.Text = chiffre2b
                    form6ctrl.chiffre2.Text = chiffre1h
                    form6ctrl.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        form6ctrl.chiffre1.Text = chiffre2b
                        form6ctrl.chiffre2.Text = chiffre1h
                    Else
                        form6ctrl.chiffre1.Text = chiffre1h
                        form6ctrl.chiffre2.Text = chiffre2b
                    End If
                    form6ctrl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form6ctrl.chiffre1.Text = chiffre2b
                        form6ctrl.chiffre2.Text = chiffre1h
                    Else
                        form6ctrl.chiffre1.Text = chiffre1h
                        form6ctrl.chiffre2.Text = chiffre2b
                    End If
                    form6ctrl.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        form6ctrl.chiffre1.Text = chiffre2b
                        form6ctrl.chiffre2.Text = chiffre1h
                    Else
                        form6ctrl.chiffre1.Text = chiffre1h
                        form6ctrl.chiffre2.Text = chiffre2b
                    End If
                    form6ctrl.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        form6ctrl.chiffre3.Text = chiffre3d
                        form6ctrl.chiffre4.Text = chiffre1g
                        form6ctrl.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form6ctrl.chiffre3.Text = chiffre3d
                            form6ctrl.chiffre4.Text = chiffre1g
                        Else
                            form6ctrl.chiffre3.Text = chiffre1g
                            form6ctrl.chiffre4.Text = chiffre3d
                        End If
                        form6ctrl.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form6ctrl.chiffre3.Text = chiffre3d
                            form6ctrl.chiffre4.Text = chiffre1g
                        Else
                            form6ctrl.chiffre3.Text = chiffre1g
                            form6ctrl.chiffre4.Text = chiffre3d
                        End If
                        form6ctrl.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form6ctrl.chiffre3.Text = chiffre3d
                            form6ctrl.chiffre4.Text = chiffre1g
                        Else
                            form6ctrl.chiffre3.Text = chiffre1g
                            form6ctrl.chiffre4.Text = chiffre3d
                        End If
                        form6ctrl.signe2.Text = ":"
                    End If
                End If
                ' Row 3 here comes from the right-hand neighbour, not from a tile above as in the
                ' other two modes.
                If trh3 = 1 Then
                    If operation = 1 Then
                        form6ctrl.chiffre5.Text = chiffre4g
                        form6ctrl.chiffre6.Text = chiffre1d
                        form6ctrl.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            form6ctrl.chiffre5.Text = chiffre4g
                            form6ctrl.chiffre6.Text = chiffre1d
                        Else
                            form6ctrl.chiffre5.Text = chiffre1d
                            form6ctrl.chiffre6.Text = chiffre4g
                        End If
                        form6ctrl.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form6ctrl.chiffre5.Text = chiffre4g
                            form6ctrl.chiffre6.Text = chiffre1d
                        Else
                            form6ctrl.chiffre5.Text = chiffre1d
                            form6ctrl.chiffre6.Text = chiffre4g
                        End If
                        form6ctrl.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            form6ctrl.chiffre5.Text = chiffre4g
                            form6ctrl.chiffre6.Text = chiffre1d
                        Else
                            form6ctrl.chiffre5.Text = chiffre1d
                            form6ctrl.chiffre6.Text = chiffre4g
                        End If
                        form6ctrl.signe3.Text = ":"
                    End If
                End If
                ' The blanking and multiplier labels follow the same rules as the other modes,
                ' driven by trd3 and trh3.
                If trd3 = 0 Then
                    form6ctrl.chiffre3.Text = "/"
                    form6ctrl.chiffre4.Text = "/"
                    form6ctrl.resultat2.Text = "/"
                    form6ctrl.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form6ctrl.chiffre5.Text = "/"
                    form6ctrl.chiffre6.Text = "/"
                    form6ctrl.resultat3.Text = "/"
                    form6ctrl.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form6ctrl.total.Text = "/"
                    form6ctrl.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    form6ctrl.m1.Text = nombrechiffre & " x"
                    form6ctrl.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form6ctrl.m3.Text = nombrechiffre & " x"
                        form6ctrl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form6ctrl.m5.Text = nombrechiffre & " x"
                        form6ctrl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No mode locked the tile. This covers drops with no locked odd tile in any window and
        ' drops below the height limit; the tile goes back to triangle25_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_2.Top = triangle25_1.Top
            triangle25_2.Left = triangle25_1.Left
        End If
        ' Colour mismatches and overlaps exit earlier, so only a lock that passed every check gets
        ' here. compteurtriangle grows by one and its new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
